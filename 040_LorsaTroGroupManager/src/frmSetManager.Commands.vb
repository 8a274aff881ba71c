Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes
Imports MelneRia
Imports LorsaTro.Common

Partial Public Class frmSetManager

#Region "Tree and panels"

    ''' <summary>
    ''' Shows or hides the classification tree of the set database (the left panel); the tree is read
    ''' the first time it is shown.
    ''' </summary>
    Private Sub ShowTree(ByVal showIt As Boolean)
        Try
            mShowtree = showIt
            If showIt AndAlso Not mTreeLoaded AndAlso GroupDB IsNot Nothing Then
                LoadTree()
            End If
            Panel1.Visible = showIt
            Splitter1.Visible = showIt OrElse CurrentViewMode <> ViewMode.Reduced
            If splitterimageleft Is Nothing Then
                splitterimageleft = New clImageInSplitter(ImageList1.Images(0), ImageList1.Images(1), Splitter1, Panel1, Panel1)
            End If
            splitterimageleft.PositionImagesInSplitters()
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub LoadTree()
        Dim langCode As String = DatabaseLanguage.GetTreeLangCode(myAPI, cmbLanguages)
        QDAPI.QDVDatabase.TreeTable.LoadTree(GroupDB.ConMgr, _dbInfo.TreeID, treeView, Function(node As TreeNode) CStr(node.Tag), langCode, GroupDB.HideCodeInTree, Nothing)
        mTreeLoaded = True
    End Sub

    ''' <summary>
    ''' Shows or hides the right panel (the workbook of the set).
    ''' </summary>
    Private Sub SetPanel3Visible(ByVal visible As Boolean)
        Panel3.Visible = visible
        Splitter2.Visible = visible AndAlso CurrentViewMode <> ViewMode.Reduced
    End Sub

    ''' <summary>
    ''' The classification tree of the set database: its items and the field it is bound to.
    ''' </summary>
    Private Sub EditTree()
        If GroupDB.IsEncrypted Then
            MsgBox(My.Resources.Resources.CANNOT_EDIT_PROTECTED_TREE, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
            Exit Sub
        End If
        Try
            Dim bound As QDAPI.QDVDatabase.IndexFields = CType(CInt(GetGlobalOptionValue("TreeStructureBound")), QDAPI.QDVDatabase.IndexFields)
            Dim frm As New frmEditTree(GroupDB, bound, DatabaseLanguage.GetTreeLangCode(myAPI, cmbLanguages))
            If frm.ShowDialog() = DialogResult.OK Then
                GroupDB.SetInformation(UCase("TreeStructureBound"), CDbl(frm.TreeStructureBound), "")
                GroupDB.HideCodeInTree = frm.HideCodeInTree
                mTreeLoaded = False
                ShowTree(mShowtree)
                lblPanel1Top.Text = String.Format(My.Resources.Resources.GRP_TreeviewBasedOn, frm.TreeStructureBound.ToString)
            End If
            frm.Dispose()
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

#End Region

#Region "Databases"

    ''' <summary>
    ''' Opens the database a row of the set comes from (a set database or an article database) at that
    ''' row.
    ''' </summary>
    Private Sub FindInDatabase()
        If wbView2.ActiveWorkbook Is Nothing OrElse wbView2.ActiveWorksheet.Index <> 0 Then Exit Sub
        Dim row As Integer = wbView2.ActiveCell.Row
        If row < 2 OrElse row > MaxRow2 Then Exit Sub
        Dim article As New QDAPI.ArticleDatabase.ArticlesImage.ArticlesImg
        article.Description = ArticleSheet.Cells(row, 1).Text
        article.Reference = ArticleSheet.Cells(row, 2).Text
        article.Family = ArticleSheet.Cells(row, 3).Text
        article.Manufacturer = ArticleSheet.Cells(row, 4).Text
        article.UserDefinedField = ArticleSheet.Cells(row, 5).Text
        article.Path = CInt(If(IsNumeric(ArticleSheet.Cells(row, 6).Value), ArticleSheet.Cells(row, 6).Value, 0))
        article.DatabaseName = ArticleSheet.Cells(row, 7).Text
        If article.DatabaseName = "" OrElse article.DatabaseName = "VIRTUALARTICLE" Then Exit Sub

        Dim fullPath As String = QDAPI.Common.CombineDatabasePath(myAPI.GetDatabasePath(article.Path, False, False), article.DatabaseName)
        If article.DatabaseName.ToLower.EndsWith(".grp") Then
            Dim manager As frmSetManager = clSetManagement.OpenGroupManager(article.Path, article.DatabaseName, fullPath, myAPI)
            If manager IsNot Nothing Then
                manager.ShowRow(article, Nothing, QDAPI.Common.RowType.NoType, True)
                manager.BringToFront()
            End If
        Else
            Dim manager As SyveVik.frmArticleManager = SyveVik.clArticleManagement.OpenArticleManager(article.Path, article.DatabaseName, fullPath, myAPI, True)
            If manager IsNot Nothing Then
                If Not manager.Visible Then manager.Show()
                manager.ShowRow(article)
                manager.BringToFront()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens an article database, whose articles can then be copied into the set being edited.
    ''' </summary>
    Private Sub SelectArticleDatabase()
        Dim frmSelectDB As New frmSelectDatabase(myAPI, frmSelectDatabase.EAllowedDatabaseTypes.Articles, False, myAPI.MainWaitingBar, MainForm)
        If frmSelectDB.ShowDialog() = DialogResult.OK AndAlso frmSelectDB.SelectedDatabaseInfo IsNot Nothing Then
            Dim manager As SyveVik.frmArticleManager = SyveVik.clArticleManagement.OpenNewArticleManager(frmSelectDB.SelectedDatabaseInfo, myAPI)
            If manager IsNot Nothing AndAlso Not manager.Visible Then manager.Show()
        End If
        frmSelectDB.Dispose()
    End Sub

    ''' <summary>
    ''' The field manager of the set database; the list is read again after a change.
    ''' </summary>
    Friend Sub FieldManagerLaunch()
        If GroupDB.IsEncrypted Then
            MsgBox(My.Resources.Resources.CANNOT_FIELD_MANAGER, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
            Exit Sub
        End If
        Try
            StoreWorkbook()
            Dim fieldManager As New frmFieldManager(myAPI, GroupDB, "")
            If fieldManager.ShowDialog() = DialogResult.OK Then
                LoadListOfSets(-1, True)
            End If
            fieldManager.Dispose()
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a field (a name and a value column) to every article row of the set; undoable.
    ''' </summary>
    Private Sub AddFields()
        If wbView2.ActiveWorkbook Is Nothing OrElse wbView2.ActiveTabIndex <> 0 Then Exit Sub
        UnprotectWorkbooks()
        Try
            clundo.BeginTransaction(My.Resources.Resources.Undo_AddFields, Nothing, False)
            clundo.AdaptNrOfFields(clGroupSupport.GetNrOfFields(wbView2.ActiveWorkbook) + 1)
            clundo.CommitTransaction(Nothing)
            MustBeStored = True
        Catch ex As Exception
            clundo.RollBackTransaction()
            Utility.MyError(ex, True)
        Finally
            ProtectWorkBooks()
        End Try
    End Sub

    ''' <summary>
    ''' Fills the database with test sets (TEST1 ... TEST10), each with the default workbook.
    ''' </summary>
    Private Sub CreateGroupsForTest()
        Try
            For n As Integer = 1 To 10
                Dim reference As String = "TEST" & n.ToString
                If GroupDB.GetGroupRowID(reference) >= 0 Then Continue For
                Dim rowId As Long = GroupDB.CreateGroup(reference, "Test set " & n.ToString, _dbInfo.DefaultFamily, _dbInfo.DefaultManufacturer, _dbInfo.DefaultUserDefinedField, False)
                Dim fields As New Dictionary(Of String, Object)
                fields.Add("RowID", rowId)
                fields.Add("SetImage", myAPI.CompressByteArray(clGroupSupport.CreateDefaultWbook(Nothing, 0, False, False, False), "MyName"))
                GroupDB.WriteGroupInfo(fields)
            Next
            LoadListOfSets(-1, True)
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

#End Region

#Region "Interface IMultipleSets"

    ''' <summary>
    ''' A search through all sets starts at the set shown.
    ''' </summary>
    Public Sub MarkAsFirstSet() Implements IMultipleSets.MarkAsFirstSet
        FirstSet = wbView1.ActiveCell.Row
    End Sub

    ''' <summary>
    ''' Shows the next set of the list (after the last one, the first); False once the search is back
    ''' at the set it started from.
    ''' </summary>
    Public Function GetNextSet() As Boolean Implements IMultipleSets.GetNextSet
        If MaxRow < 2 Then Return False
        StoreWorkbook()
        Dim row As Integer = wbView1.ActiveCell.Row + 1
        If row > MaxRow OrElse row < 2 Then row = 2
        If row = FirstSet Then Return False
        SelectingNewSet = True
        Try
            wbView1.RangeSelection = GroupSheet.Cells(row, SortColumn).EntireRow
            ' The set is loaded at once, not by the timer, so the search sees its workbook.
            If Timer1.Enabled Then Timer1_Tick(Nothing, EventArgs.Empty)
        Finally
            SelectingNewSet = False
        End Try
        Return True
    End Function

#End Region

    Private Sub wbView1_MyEntireRowSelected(sender As MyWorkbookView) Handles wbView1.MyEntireRowSelected
        wbView1.Focus()
    End Sub

End Class
