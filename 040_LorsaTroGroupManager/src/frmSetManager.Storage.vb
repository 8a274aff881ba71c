Imports MelneRia
Imports SpreadsheetGear
Imports LorsaTro.Common

Partial Public Class frmSetManager

    ''' <summary>
    ''' The values typed in the input fields (names QDV_Input_...) of the sets shown, by set row id, so
    ''' that a set selected again shows the inputs it was given.
    ''' </summary>
    Private InputFieldValues As New Dictionary(Of Long, Dictionary(Of String, Object))

    ''' <summary>
    ''' Writes the workbook of the set shown back into the set database (its SetImage) when it was
    ''' changed in the editing view. The other views never write the database: their changes are the
    ''' input values, kept by StoreInputFields.
    ''' </summary>
    Friend Sub StoreWorkbook()
        If wbView2.IsEditing Then wbView2.EndEdit()
        Dim changed As Boolean = MustBeStored OrElse (clMyGuiConnector2 IsNot Nothing AndAlso clMyGuiConnector2.ChangesDone)
        If Not changed Then Exit Sub
        Try
            If CurrentViewMode = ViewMode.Editing AndAlso GroupDB IsNot Nothing AndAlso CurrentGroupID >= 0 AndAlso
               Not FullDatabaseIsPublicAndLocked AndAlso wbView2.ActiveWorkbook IsNot Nothing Then
                Dim image As Byte() = wbView2.ActiveWorkbook.SaveToMemory(FileFormat.OpenXMLWorkbook)
                Dim fields As New Dictionary(Of String, Object)
                fields.Add("RowID", CurrentGroupID)
                fields.Add("SetImage", myAPI.CompressByteArray(image, "MyName"))
                GroupDB.WriteGroupInfo(fields)
            End If
            MustBeStored = False
            If clMyGuiConnector2 IsNot Nothing Then clMyGuiConnector2.ChangesDone = False
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' The input names of the workbook shown that refer to one cell: name -> cell.
    ''' </summary>
    Private Function GetInputCells(wbook As IWorkbook) As Dictionary(Of String, IRange)
        Dim cells As New Dictionary(Of String, IRange)(StringComparer.OrdinalIgnoreCase)
        If wbook Is Nothing Then Return cells
        For Each nm As IName In wbook.Names
            If nm IsNot Nothing AndAlso nm.Name.StartsWith("QDV_Input_") AndAlso Not nm.RefersTo.Contains("#REF!") Then
                Dim rng As IRange = Nothing
                Try
                    rng = nm.RefersToRange
                Catch ex As Exception
                    rng = Nothing
                End Try
                If rng IsNot Nothing AndAlso rng.CellCount = 1 AndAlso Not cells.ContainsKey(nm.Name) Then cells.Add(nm.Name, rng)
            End If
        Next
        Return cells
    End Function

    ''' <summary>
    ''' Keeps the values of the input fields of the set shown.
    ''' </summary>
    Private Sub StoreInputFields()
        If CurrentGroupID < 0 OrElse wbView2.ActiveWorkbook Is Nothing Then Exit Sub
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For Each kvp In GetInputCells(wbView2.ActiveWorkbook)
            If kvp.Value.HasFormula Then Continue For
            values(kvp.Key) = kvp.Value.Value
        Next
        InputFieldValues(CurrentGroupID) = values
    End Sub

    ''' <summary>
    ''' Puts back the input values kept for the set being shown (the set row id comes from the row
    ''' selected in the list, the set being loaded).
    ''' </summary>
    Private Sub FillInputFields()
        Dim rowId As Long = -1
        If wbView1.ActiveCell IsNot Nothing AndAlso ColRowID >= 0 Then
            Dim v As Object = GroupSheet.Cells(wbView1.ActiveCell.Row, ColRowID).Value
            If v IsNot Nothing AndAlso IsNumeric(v) Then rowId = CLng(v)
        End If
        If rowId < 0 OrElse Not InputFieldValues.ContainsKey(rowId) Then Exit Sub
        WriteInputValues(InputFieldValues(rowId))
    End Sub

    ''' <summary>
    ''' Fills the input fields from the image of a set kept in a row of an estimate (a compressed
    ''' workbook): each input of the set shown takes the value of the input of the same name.
    ''' </summary>
    Private Sub FillInputFields(ByVal blob As Byte(), ByVal rowtype As QDAPI.Common.RowType)
        If blob Is Nothing OrElse blob.Length = 0 Then Exit Sub
        Dim wbook As IWorkbook = Nothing
        Try
            wbook = SpreadsheetGear.Factory.GetWorkbookSet().Workbooks.OpenFromMemory(myAPI.InflateByteArray(blob))
            Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each kvp In GetInputCells(wbook)
                values(kvp.Key) = kvp.Value.Value
            Next
            WriteInputValues(values)
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            If wbook IsNot Nothing Then wbook.Close()
        End Try
    End Sub

    Private Sub WriteInputValues(values As Dictionary(Of String, Object))
        Dim storedOwnChangesBusy As Boolean = OwnChangesBusy
        OwnChangesBusy = True
        UnprotectWorkbooks()
        Try
            For Each kvp In GetInputCells(wbView2.ActiveWorkbook)
                If values.ContainsKey(kvp.Key) AndAlso Not kvp.Value.HasFormula Then kvp.Value.Value = values(kvp.Key)
            Next
            wbView2.ActiveWorkbookSet.Calculate()
        Finally
            ProtectWorkBooks()
            OwnChangesBusy = storedOwnChangesBusy
        End Try
    End Sub

#Region "Settings"

    Private Function GetSettingsFileName() As String
        Return IO.Path.Combine(appPath, "SetManager_PathNo" & _dbInfo.PathNo.ToString & "_" & IO.Path.GetFileName(_dbInfo.Name) & ".xml")
    End Function

    ''' <summary>
    ''' Reads the layout kept for the set database and takes the view it asks for: the editing view when
    ''' the manager edits, otherwise the last view used. The sort column and the filters come with it.
    ''' </summary>
    Private Sub Load_settings()
        Try
            MySettings = Settings.LoadObject(GetSettingsFileName())
        Catch ex As Exception
            Utility.MyError(ex, True)
            MySettings = New Settings
        End Try

        Dim newViewMode As ViewMode = If(EditMode, ViewMode.Editing, MySettings.LastNonEditViewMode)
        If newViewMode <> ViewMode.Reduced AndAlso newViewMode <> ViewMode.Editing Then newViewMode = ViewMode.Standard
        _CurrentViewMode = newViewMode
        If newViewMode <> ViewMode.Editing Then LastNonEditViewMode = newViewMode

        Dim viewInfo As Settings.ViewSettings = MySettings.myViewSettings(newViewMode)
        If viewInfo.size.Width > 0 Then
            If newViewMode = ViewMode.Reduced Then
                Me.Size = New Size(242, 70)
            Else
                Me.Size = viewInfo.size
            End If
            Me.Location = viewInfo.location
            Me.Bounds = CommonUtility.ConstrainToScreen(Me.Bounds)
            Me.Panel1.Width = viewInfo.width1
            Me.Panel2.Width = viewInfo.width2
            Me.Panel3.Width = viewInfo.width3
            Me.Panel1.Visible = viewInfo.Panel1Visible
            Me.Panel2.Visible = viewInfo.Panel2Visible
        End If
        SetPanel3Visible(If(newViewMode = ViewMode.Reduced, False, viewInfo.Panel3Visible))
        mShowtree = viewInfo.showtree
        If Not String.IsNullOrEmpty(viewInfo.SortColumnId) Then
            NormalSortColumnID = viewInfo.SortColumnId
            SortColumnID = NormalSortColumnID
        End If
        LoadFilters()
    End Sub

    ''' <summary>
    ''' Writes the layout of the manager (taken by SaveOldLoadNewSettings) for the set database.
    ''' </summary>
    Private Sub Save_settings()
        If _dbInfo Is Nothing OrElse Me.WindowState = FormWindowState.Minimized Then Exit Sub
        MySettings.LastNonEditViewMode = LastNonEditViewMode
        MySettings.LanguageCode = DatabaseLanguage.GetLangCode(cmbLanguages)
        Settings.SaveObject(MySettings, GetSettingsFileName())
    End Sub

    ''' <summary>
    ''' The defaults of the options the manager keeps in the set database (labels in upper case).
    ''' </summary>
    Friend Sub InitializeGlobalOptions()
        DefaultGlobalOptionValues.Clear()
        DefaultGlobalOptionText.Clear()
        DefaultGlobalOptionValues.Add(("TreeStructureBound").ToUpper, QDAPI.QDVDatabase.IndexFields.Family)
    End Sub

    ''' <summary>
    ''' The value of an option kept in the set database, its default when the database has none.
    ''' </summary>
    Friend Function GetGlobalOptionValue(Label As String) As Double
        Dim defaultValue As Double = 0
        If DefaultGlobalOptionValues.ContainsKey(UCase(Label)) Then defaultValue = DefaultGlobalOptionValues(UCase(Label))
        If GroupDB Is Nothing Then Return defaultValue
        Return GroupDB.GetInformationValue(UCase(Label), defaultValue)
    End Function

    ''' <summary>
    ''' The field the classification tree is bound to becomes the sort column; its column id is
    ''' returned ("" when the tree is bound to no field of the sets).
    ''' </summary>
    Private Function SetSortColumnToTree(ByVal TreeBound As Integer) As String
        Dim columnId As String = ""
        Select Case CType(TreeBound, QDAPI.QDVDatabase.IndexFields)
            Case QDAPI.QDVDatabase.IndexFields.Reference : columnId = "Reference"
            Case QDAPI.QDVDatabase.IndexFields.Description : columnId = "Description"
            Case QDAPI.QDVDatabase.IndexFields.Family : columnId = "Family"
            Case QDAPI.QDVDatabase.IndexFields.Manufacturer : columnId = "Manufacturer"
            Case QDAPI.QDVDatabase.IndexFields.UserDefinedField : columnId = "UserDefinedField"
        End Select
        If columnId <> "" AndAlso VarCols IsNot Nothing AndAlso VarCols.ContainsKey(columnId) Then
            SortColumnID = columnId
        End If
        Return columnId
    End Function

#End Region

End Class
