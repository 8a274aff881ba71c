' Edits per-manufacturer rebate tables kept in a rebates database, using a list of rebate headers
' and a protected spreadsheet grid. Loading the form fills the manufacturer list, and the
' connection's read-only status decides which actions are enabled. Selecting a header loads its
' rebate rows into the grid. Edits to the grid set a pending-change flag that locks navigation
' until Save writes the rows back by their RowID or Cancel reloads them. The flags _loadingRebates
' and _loadingManDetails are raised around programmatic fills so that change handlers don't
' mistake them for user edits. A separate header-editing mode handles creating and saving
' manufacturer headers.
Imports QDAPI
Imports LorsaTro.Data
Imports SpreadsheetGear
Imports SpreadsheetGear.Data

Friend Class frmRebateEditor
    ''' <summary>
    ''' Column positions in the grid, matching the column order of the SELECT in LoadRebates: 0
    ''' code, 1 derogation, 2 rebate, 3 label, 4 comment, 5 RowID.
    ''' </summary>
    Private Enum RebateColsEnum
        RebateCode = 0
        DerogationRebate
        Rebate
        RebateLabel
        RebateComment
        RowID
    End Enum

    Private ReadOnly _firstDataColumn As Integer = 0
    ''' <summary>
    ''' Row 0 holds the header captions, so rebate data starts at row 1.
    ''' </summary>
    Private ReadOnly _firstDataRow As Integer = 1
    Private _myAPI As QDAPI.Common
    Private _rebatesChanged As Boolean
    ''' <summary>
    ''' While True, ww_RangeChanged ignores changes, so fills and clears done in code don't count as
    ''' user edits.
    ''' </summary>
    Private _loadingRebates As Boolean
    Private _loadingManufacturers As Boolean
    Private ReadOnly _qdvPath As String
    Private _loadingManDetails As Boolean
    Private _rebatesFileName As String
    Private _isReadOnly As Boolean
    Private m_SortingColumn As ColumnHeader
    ''' <summary>
    ''' Database ID of the header shown in the detail panel; -1 when none is loaded or a new header
    ''' is being entered.
    ''' </summary>
    Private _rowID As Integer = -1

    Public Sub New(myAPI As QDAPI.Common, qdvPath As String)
        MyBase.New()

        InitializeComponent()

        Try
            _myAPI = myAPI
            _qdvPath = qdvPath

            ' The order matters: LoadManufacturers sets _isReadOnly, so the read-only lock below
            ' must come after it.
            ww.BackgroundCalculation = False
            ww.ActiveWorkbook.WindowInfo.DisplayWorkbookTabs = False
            Utility.InitializeWorkbookView(ww)

            ww.AllowEditCommands = True
            InitializeHeader(ww.ActiveWorksheet)

            _rebatesFileName = QDAPI.Rebates.GetRebatesFileName(qdvPath)
            LoadManufacturers(qdvPath)

            ' The flag is raised because locking the whole range is done in code and must not mark
            ' the rebates as changed.
            If _isReadOnly Then
                _loadingRebates = True
                Text = Text & " " & My.Resources.FormTextReadOnly
                ww.ActiveWorksheet.Range.Locked = True
                _loadingRebates = False
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)

        End Try
    End Sub
    ''' <summary>
    ''' The list item's text is the manufacturer code; sub-items 1, 2 and 3 hold date, version and
    ''' name, as written by AddListViewItem.
    ''' </summary>
    Public ReadOnly Property SelectedManufacturerCode As String
        Get
            If lwManufacturers.SelectedItems.Count > 0 Then Return lwManufacturers.SelectedItems(0).Text Else Return Nothing
        End Get
    End Property

    Public ReadOnly Property SelectedVersion As Integer
        Get
            ' Returns -1 with no selection; LoadManufacturer uses this to skip the header lookup.
            If lwManufacturers.SelectedItems.Count > 0 Then Return CInt(lwManufacturers.SelectedItems(0).SubItems(2).Text) Else Return -1
        End Get
    End Property

    Public ReadOnly Property SelectedRebatesDate As Date
        Get
            ' With no selection, Nothing becomes Date.MinValue. The date is parsed back from the
            ' text that AddListViewItem stored.
            If lwManufacturers.SelectedItems.Count > 0 Then Return CDate(lwManufacturers.SelectedItems(0).SubItems(1).Text) Else Return Nothing
        End Get
    End Property
    Public ReadOnly Property RebatesFileName As String
        Get
            Return _rebatesFileName
        End Get
    End Property

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Try
            Cursor = Cursors.WaitCursor
            ' With nothing selected there is no loaded grid to save, so the pending flag and the
            ' controls are left as they are.
            If lwManufacturers.SelectedItems.Count > 0 Then
                UpdateRebates(_qdvPath)
                _rebatesChanged = False
                SetControls()
            End If

        Catch ex As Exception
            Utility.MyError(ex, True)

        Finally
            Cursor = Cursors.Default

        End Try

    End Sub
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Try
            Cursor = Cursors.WaitCursor
            ' Discards grid edits by reloading the selected header's rows from the database.
            LoadRebates(SelectedManufacturerCode, SelectedVersion, SelectedRebatesDate)
            _rebatesChanged = False
            SetControls()
        Catch ex As Exception
            Utility.MyError(ex, True)

        Finally
            Cursor = Cursors.Default

        End Try
    End Sub
    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
        Try
            Dim fileName As String = _myAPI.GetQdvTempFileName(".xlsx", SelectedManufacturerCode & "_Rebates_", False)
            ' The sheet was named "Rebates" in InitializeHeader, so an exported file has the
            ' worksheet that the import looks for.
            ww.ActiveWorkbook.SaveAs(fileName, FileFormat.OpenXMLWorkbook)
            Process.Start(fileName)

        Catch ex As Exception
            Utility.MyError(ex, True)

        End Try
    End Sub
    Private Sub btnDeleteDerogationRebates_Click(sender As Object, e As EventArgs) Handles btnDeleteDerogationRebates.Click
        Try
            If MessageBox.Show(My.Resources.MsgBox_DeleteDerogationRebates, "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' Clears column 1 (derogation) from the first data row to the last used row, in
                ' the grid only. The database changes only when UpdateRebates runs.
                ww.ActiveWorksheet.Range(_firstDataRow, 1, Utility.RangeLastRow(ww.ActiveWorksheet.UsedRange), 1).ClearContents()
            End If

        Catch ex As Exception
            Utility.MyError(ex, True)

        End Try
    End Sub
    Private Sub btnQuit_Click(sender As Object, e As EventArgs) Handles btnQuit.Click
        Close()
    End Sub

    Private Sub lwManufacturers_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lwManufacturers.SelectedIndexChanged
        Try
            Cursor = Cursors.WaitCursor
            If lwManufacturers.SelectedItems.Count > 0 Then
                checkRebateChanges()

                LoadRebates(lwManufacturers.SelectedItems(0).Text, CInt(lwManufacturers.SelectedItems(0).SubItems(2).Text), CDate(lwManufacturers.SelectedItems(0).SubItems(1).Text))
                SetControls()

                LoadManufacturer()
            End If

        Catch ex As Exception
            Utility.MyError(ex, True)

        Finally
            Cursor = Cursors.Default

        End Try
    End Sub

    Private Sub ww_ShowError(sender As Object, e As SpreadsheetGear.Windows.Forms.ShowErrorEventArgs) Handles ww.ShowError
        ' Marks view errors as handled, which keeps the view from showing its own error message.
        e.Handled = True
    End Sub

    Private Sub ww_RangeChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs) Handles ww.RangeChanged
        If Not _loadingRebates Then
            ' Only changes whose range starts at the derogation column are checked. Each changed
            ' row in that column is cleared if IsRebateValid rejects the value.
            If e.Range.Column = 1 Then
                For r = 0 To e.Range.RowCount - 1
                    If e.Range(r, 0).Value IsNot Nothing Then
                        If Not QDAPI.Rebates.IsRebateValid(e.Range(r, 0).Value) Then e.Range(r, 0).Value = Nothing
                    End If
                Next
            End If

            ' Any user edit puts the form into the pending state: the list and manufacturer
            ' actions are off, and only Save or Cancel (through SetControls) turns them back on.
            _rebatesChanged = True
            lwManufacturers.Enabled = False
            btnNewMan.Enabled = False
            btnDeleteMan.Enabled = False
            PlInfo.Enabled = False

            btnSave.Enabled = True
            btnCancel.Enabled = True
            btnAddRebateCode.Enabled = False
            btnExport.Enabled = False
            btnImportRebates.Enabled = False
        End If
    End Sub

    Private Sub frmRebateEditor_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            checkRebateChanges()
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try

    End Sub
    ''' <summary>
    ''' Resets the flag whether or not the user chose to save. Unsaved grid values stay on screen
    ''' until the next LoadRebates.
    ''' </summary>
    Private Sub checkRebateChanges()
        If _rebatesChanged Then
            If MessageBox.Show(String.Format(My.Resources.MsgBox_SaveChanges, SelectedManufacturerCode), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                UpdateRebates(_qdvPath)
            End If

            _rebatesChanged = False
        End If
    End Sub
    ''' <summary>
    ''' Sets the normal browsing state. Actions that need a header depend on a selection, and
    ''' actions that write also need the connection not to be read-only.
    ''' </summary>
    Private Sub SetControls()
        Dim manSelected As Boolean = lwManufacturers.SelectedItems.Count > 0
        lwManufacturers.Enabled = True
        btnNewMan.Enabled = Not _isReadOnly
        btnDeleteMan.Enabled = manSelected AndAlso Not _isReadOnly
        PlInfo.Enabled = manSelected
        txtManCode.Enabled = False
        dtRebates.Enabled = False
        btnSaveMan.Enabled = False
        btnCancelMan.Enabled = False

        ww.Enabled = manSelected
        btnSave.Enabled = False
        btnCancel.Enabled = False
        btnDeleteDerogationRebates.Enabled = manSelected And Not _isReadOnly
        btnAddRebateCode.Enabled = manSelected AndAlso Not _isReadOnly
        btnExport.Enabled = manSelected
        btnImportRebates.Enabled = manSelected AndAlso Not _isReadOnly
    End Sub

    Private Sub LoadManufacturers(qdvPath As String)

        Try
            _loadingManufacturers = True
            lwManufacturers.BeginUpdate()
            lwManufacturers.Items.Clear()
            ' A local file that doesn't exist leaves the list empty and _isReadOnly at False.
            ' Remote paths are always queried.
            If QDAPI.QdvDatabasePath.IsRemotePath(qdvPath) OrElse IO.File.Exists(RebatesFileName) Then
                Using cnxM = Common.GetConnectionManager(RebatesFileName, "")
                    cnxM.OpenConnection()
                    ' Shows the server name for file databases and the database name otherwise, in
                    ' brackets after the form title.
                    Me.Text = Me.Text & " [" & If(cnxM.IsFileDatabase, cnxM.ServerName, cnxM.DatabaseName) & "]"
                    _isReadOnly = cnxM.IsReadOnly
                    Using l As IDataReader = cnxM.GetDataReader("SELECT ManufacturerCode, ManufacturerName, Date, Version, RowID FROM Rebates_Header order by ManufacturerCode, Date, Version")
                        Do While l.Read
                            ' Dates are stored as numbers and turned into Date by the connection
                            ' manager. Version is read as Int64 and narrowed to Integer.
                            AddListViewItem(CType(l("RowID"), Long), l.GetString(0), l.GetString(1), cnxM.ToDateTime(l.GetDouble(2)), CInt(l.GetInt64(3)))
                        Loop

                    End Using

                End Using

            End If

        Finally
            lwManufacturers.EndUpdate()
            _loadingManufacturers = False

        End Try

    End Sub

    ''' <summary>
    ''' Items are keyed by the RowID text. An existing key updates that item's sub-items in place,
    ''' and a new key adds an item at the end. This way saving an existing header refreshes its row
    ''' instead of duplicating it.
    ''' </summary>
    Private Function AddListViewItem(rowID As Long, manCode As String, manName As String, rebatesDate As Date, version As Integer) As ListViewItem
        Dim ndx As Integer = lwManufacturers.Items.IndexOfKey(rowID)
        Dim newItem As ListViewItem = If(ndx > -1, lwManufacturers.Items(ndx), lwManufacturers.Items.Add(rowID.ToString, manCode, 0))
        If ndx = -1 Then
            With newItem
                ' New items alternate colours by position: even indexes keep the default
                ' background and odd ones get AliceBlue.
                If newItem.Index Mod 2 = 0 Then
                    .BackColor = .BackColor
                Else
                    .BackColor = Color.AliceBlue
                End If
                ' Date and version are stored as display text; the Selected* properties convert
                ' them back with CDate and CInt.
                .SubItems.Add(rebatesDate)
                .SubItems.Add(version)
                .SubItems.Add(manName)
            End With

        Else
            With newItem
                .SubItems(1).Text = rebatesDate
                .SubItems(2).Text = version
                .SubItems(3).Text = manName
            End With

        End If

        Return newItem
    End Function

    Private Sub LoadRebates(manufacturerCode As String, rebatesVersion As Integer, rebateDate As Date)
        Dim wsht As IWorksheet = ww.ActiveWorksheet

        Try

            _loadingRebates = True
            wsht.ProtectContents = False
            ' Clears whole rows from row 1 to the last used row, so no rows from the previously
            ' loaded header remain below the new data.
            wsht.Range(_firstDataRow, 0, Utility.RangeLastRow(wsht.UsedRange), 0).EntireRow.ClearContents()
            If QDAPI.QdvDatabasePath.IsRemotePath(RebatesFileName) OrElse IO.File.Exists(RebatesFileName) Then
                Dim dt As DataTable
                Using cnxM = Common.GetConnectionManager(RebatesFileName, "")
                    cnxM.OpenConnection()
                    ' The derogation value is returned only where UseDerogation is 1, so rows
                    ' without a derogation show an empty cell in column 1.
                    dt = cnxM.GetDataTable($"SELECT RebateCode, CASE WHEN UseDerogation=1 THEN DerogationRebate ELSE null END As DerogationRebate2, Rebate, RebateLabel, RebateComment, RowID " &
                                           $"FROM Rebates WHERE ManufacturerCode = {DataUtility.SQLString(manufacturerCode)} AND Version = {rebatesVersion} AND Date = {cnxM.ToDbDateAsNumber(rebateDate).ToString(Globalization.CultureInfo.InvariantCulture)}")
                End Using

                ' The rows are written starting at row 1, column 0, without headers, so the
                ' DataTable columns land in the RebateColsEnum positions.
                wsht.Range(_firstDataRow, _firstDataColumn, _firstDataRow + dt.Rows.Count, dt.Columns.Count + _firstDataColumn).CopyFromDataTable(dt, SetDataFlags.NoColumnHeaders)
                ' Limits the visible area to columns A through E, which keeps the RowID column out
                ' of view. For example, 3 rows give "A1:E4": the header plus three data rows.
                ww.DisplayReference = $"A1:E{_firstDataRow + dt.Rows.Count}"

            End If
            ww.ActiveWorksheetWindowInfo.ScrollRow = 0

        Finally
            ' Protection is restored even if the query fails, so the locks set in InitializeHeader
            ' apply again.
            wsht.ProtectContents = True
            _loadingRebates = False

        End Try
    End Sub
    ''' <summary>
    ''' Writes only the derogation, label and comment columns, the same columns that
    ''' InitializeHeader leaves unlocked. Rows are matched by the hidden RowID in column 5 and not
    ''' by the current selection.
    ''' </summary>
    Private Sub UpdateRebates(dbPath As String)
        Using cnxM = Common.GetConnectionManager(RebatesFileName, "")
            cnxM.OpenConnection()
            Using txs = cnxM.BeginTranScope()
                Using cmd As IDbCommand = cnxM.CreateCommand("UPDATE Rebates SET UseDerogation=@UseDerogation, DerogationRebate=@DerogationRebate, RebateLabel = @RebateLabel, RebateComment = @RebateComment WHERE RowID = @RowID")
                    ' The parameters are created once with placeholder values and refilled for
                    ' each row before every execution.
                    cnxM.AddParameter(cmd, "@UseDerogation", DbType.Int32, 0)
                    cnxM.AddParameter(cmd, "@DerogationRebate", DbType.Double, -1)
                    cnxM.AddParameter(cmd, "@RowID", DbType.Int64, -1)
                    cnxM.AddParameter(cmd, "@RebateLabel", DbType.String, "")
                    cnxM.AddParameter(cmd, "@RebateComment", DbType.String, "")

                    ' Update Rebates with cmd.ExecuteNonQuery
                    For r As Integer = _firstDataRow To Utility.RangeLastRow(ww.ActiveWorksheet.UsedRange)
                        cmd.Parameters("@RowID").Value = ww.ActiveWorksheet.Range(r, 5).Value
                        ' Rows without a RowID are not rebate rows loaded from the database and
                        ' are skipped.
                        If cmd.Parameters("@RowID").Value IsNot Nothing Then
                            Dim rebateCode As Object = ww.ActiveWorksheet.Range(r, 1).Value
                            ' A valid derogation gives UseDerogation 1 with the value itself. An
                            ' empty or invalid one gives 0 and a stored value of 0, which
                            ' LoadRebates then shows as empty.
                            Dim isValid As Byte = If(QDAPI.Rebates.IsRebateValid(rebateCode), 1, 0)
                            cmd.Parameters("@UseDerogation").Value = isValid
                            cmd.Parameters("@DerogationRebate").Value = If(isValid <> 0, rebateCode, 0)
                            ' Empty label and comment cells are saved as empty strings and not as
                            ' null.
                            cmd.Parameters("@RebateLabel").Value = If(ww.ActiveWorksheet.Range(r, 3).Value, "")
                            cmd.Parameters("@RebateComment").Value = If(ww.ActiveWorksheet.Range(r, 4).Value, "")

                            cmd.ExecuteNonQuery()
                        End If
                    Next

                End Using

                ' Complete is reached only after every row has executed, so an exception part way
                ' through skips it.
                txs.Complete()
            End Using
        End Using
    End Sub

    Private Sub InitializeHeader(wsht As IWorksheet)
        Try
            _loadingRebates = True
            wsht.Name = "Rebates"
            wsht.ProtectContents = False

            With wsht
                .Range(0, RebateColsEnum.RebateCode).Formula = My.Resources.RebateCode
                .Range(0, RebateColsEnum.DerogationRebate).Formula = My.Resources.DerogationRebate
                .Range(0, RebateColsEnum.Rebate).Formula = My.Resources.Rebate
                .Range(0, RebateColsEnum.RebateLabel).Formula = My.Resources.RebateLabel
                .Range(0, RebateColsEnum.RebateComment).Formula = My.Resources.RebateComment
                .Range(0, RebateColsEnum.RowID).Formula = "ID"
                .Range.Locked = True
                ' Columns A to E use text format so codes keep their exact text; the RowID column
                ' uses an integer format.
                .Range("A:E").NumberFormat = "@"
                .Range("F:F").NumberFormat = "#"

                ' Freezes the header row so it stays visible while scrolling.
                .WindowInfo.SplitRows = 1
                .WindowInfo.SplitColumns = 0
                .WindowInfo.FreezePanes = True

                .Range.Locked = True
                ' Only the derogation, label and comment columns can be edited once protection is
                ' on. The header row is locked again just below.
                .Range(0, RebateColsEnum.DerogationRebate).EntireColumn.Locked = False
                .Range(0, RebateColsEnum.RebateLabel).EntireColumn.Locked = False
                .Range(0, RebateColsEnum.RebateComment).EntireColumn.Locked = False
                .Range("1:1").Locked = True

            End With

        Finally
            ' Protection makes the Locked settings take effect.
            wsht.ProtectContents = True
            _loadingRebates = False

        End Try

    End Sub
    Private Sub SelectFirstManufacturer()
        If lwManufacturers.Items.Count > 0 Then
            ' Selecting the item raises SelectedIndexChanged, which loads its rebates and details.
            lwManufacturers.Items(0).Selected = True
            lwManufacturers.Select()

        Else
            ' With no headers, the grid shows only the header row and the detail panel is cleared.
            ww.DisplayReference = "A1:E1"
            SetControls()
            LoadManufacturer()

        End If
    End Sub
    ''' <summary>
    ''' Entry mode for a new header: browsing and grid actions are off, and Save stays off until
    ''' ManufacturerDetail_TextChanged sees an edit.
    ''' </summary>
    Private Sub SetManufacturerControls()
        lwManufacturers.Enabled = False
        btnNewMan.Enabled = False
        btnDeleteMan.Enabled = False
        PlInfo.Enabled = True
        txtManCode.Enabled = True
        dtRebates.Enabled = True
        clearPrivateRebateControls()
        btnSaveMan.Enabled = False
        btnCancelMan.Enabled = True
        ww.Enabled = False
        btnDeleteDerogationRebates.Enabled = False
        btnAddRebateCode.Enabled = False
        btnExport.Enabled = False
        btnImportRebates.Enabled = False
    End Sub
    Private Sub LoadManufacturer()
        Try
            _loadingManDetails = True
            Using cnxM = Common.GetConnectionManager(RebatesFileName, "")
                cnxM.OpenConnection()
                Dim rh As QDAPI.RebatesHeader = Nothing
                ' A version of -1 means no selection, so no header is looked up and the fields are
                ' cleared.
                If SelectedVersion > -1 Then
                    rh = QDAPI.Rebates.GetRebatesHeader(cnxM, SelectedManufacturerCode, SelectedRebatesDate, SelectedVersion, False)
                End If

                If rh IsNot Nothing Then
                    With rh
                        ' Keeps the loaded header's ID so that btnSaveMan passes it to
                        ' SaveManufacturer.
                        _rowID = CInt(.ID)
                        txtManCode.Text = .ManufacturerCode
                        txtManName.Text = .ManufacturerName
                        dtRebates.Value = .RebatesDate
                        nupVersion.Value = .Version
                        txtComment.Text = .Comment
                    End With

                Else
                    clearPrivateRebateControls()

                End If

            End Using

        Finally
            _loadingManDetails = False

        End Try

    End Sub
    Private Sub btnNewMan_Click(sender As Object, e As EventArgs) Handles btnNewMan.Click
        _loadingManDetails = True
        Try
            ' Detaches the detail panel from the loaded header before entering new-header mode.
            _rowID = -1
            ' Gives the user a chance to save pending grid edits before the grid is disabled.
            checkRebateChanges()
            SetManufacturerControls()
            txtManCode.Select()

        Catch ex As Exception
            Utility.MyError(ex, True)

        Finally
            _loadingManDetails = False

        End Try
    End Sub
    Private Sub btnDeleteMan_Click(sender As Object, e As EventArgs) Handles btnDeleteMan.Click
        Try
            Dim manCode As String = SelectedManufacturerCode
            If Not String.IsNullOrEmpty(manCode) Then
                If MessageBox.Show(String.Format(My.Resources.MsgBox_DeletePrivateManufacturerAndRebates, manCode), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    ' Removes the header and its rebates from the database first, then drops the
                    ' list item. Selecting the first remaining item reloads the grid.
                    QDAPI.Rebates.Delete(RebatesFileName, manCode, SelectedRebatesDate, SelectedVersion)
                    lwManufacturers.Items.RemoveAt(lwManufacturers.SelectedItems(0).Index)
                    SelectFirstManufacturer()
                End If
            End If

        Catch ex As Exception
            Utility.MyError(ex, True)

        End Try

    End Sub
    Private Sub btnSaveMan_Click(sender As Object, e As EventArgs) Handles btnSaveMan.Click
        Try
            ' Only the date part is kept, so the saved date matches what the list and the rebate
            ' queries compare against.
            Dim rebatesDate As Date = dtRebates.Value.Date
            _rowID = CInt(QDAPI.Rebates.SaveManufacturer(RebatesFileName, _rowID, txtManCode.Text, txtManName.Text, rebatesDate, Convert.ToInt32(nupVersion.Value), txtComment.Text))
            ' SaveManufacturer's returned ID is the list key: an edited header updates its
            ' existing item, and a new one is added.
            Dim newItem As ListViewItem = AddListViewItem(_rowID, txtManCode.Text, txtManName.Text, rebatesDate, Convert.ToInt32(nupVersion.Value))
            ' Selecting the item raises SelectedIndexChanged, which reloads rebates and details
            ' for the saved header.
            newItem.Selected = True
            newItem.EnsureVisible()
            SetControls()
            lwManufacturers.Select()

        Catch ex As Exception
            ' A unique-constraint failure means a header with the same key values already exists,
            ' so a warning is shown.
            If ConnectionManager.IsUniqueConstraintViolation(ex) Then
                MessageBox.Show(My.Resources.RebatesManufacturerAlreadyExists, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                Utility.MyError(ex, True)
            End If

        End Try
    End Sub

    Private Sub btnCancelMan_Click(sender As Object, e As EventArgs) Handles btnCancelMan.Click
        _rowID = -1
        ' Restores the fields from the selected header, or clears them if none is selected.
        LoadManufacturer()
        SetControls()
    End Sub
    Private Sub clearPrivateRebateControls()
        ' Raised so the value resets below don't enable Save through
        ' ManufacturerDetail_TextChanged.
        _loadingManDetails = True
        txtManCode.Text = ""
        txtManName.Text = ""
        dtRebates.Value = Date.Today
        nupVersion.Value = 1
        txtComment.Text = ""
        _loadingManDetails = False

    End Sub
    ''' <summary>
    ''' Any user edit of the header fields puts the panel in edit mode, with Save and Cancel enabled
    ''' and the other actions disabled.
    ''' </summary>
    Private Sub ManufacturerDetail_TextChanged(sender As Object, e As EventArgs) Handles txtManCode.TextChanged, txtManName.TextChanged, txtComment.TextChanged, dtRebates.ValueChanged, nupVersion.ValueChanged
        If Not _loadingManDetails Then
            btnSaveMan.Enabled = True
            btnCancelMan.Enabled = True
            btnNewMan.Enabled = False
            btnDeleteMan.Enabled = False
            btnAddRebateCode.Enabled = False
            btnDeleteDerogationRebates.Enabled = False
            btnExport.Enabled = False
            btnImportRebates.Enabled = False
        End If

    End Sub

    Private Sub frmRebateEditor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            SelectFirstManufacturer()
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub lwManufacturers_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles lwManufacturers.ColumnClick
        Dim myListView As ListView = CType(sender, ListView)

        ' Get the new sorting column.
        Dim new_sorting_column As ColumnHeader = myListView.Columns(e.Column)

        ' Figure out the new sorting order.
        Dim sort_order As System.Windows.Forms.SortOrder
        If m_SortingColumn Is Nothing Then
            ' New column. Sort ascending.
            sort_order = SortOrder.Ascending
        Else
            ' See if this is the same column.
            If new_sorting_column.Equals(m_SortingColumn) Then
                ' Same column. Switch the sort order.
                If m_SortingColumn.Text.StartsWith(">> ") Then
                    sort_order = SortOrder.Descending
                Else
                    sort_order = SortOrder.Ascending
                End If
            Else
                ' New column. Sort ascending.
                sort_order = SortOrder.Ascending
            End If

            ' Remove the old sort indicator.
            m_SortingColumn.Text = m_SortingColumn.Text.Substring(3)
        End If

        ' Display the new sort order.
        m_SortingColumn = new_sorting_column
        If sort_order = SortOrder.Ascending Then
            m_SortingColumn.Text = ">> " & m_SortingColumn.Text
        Else
            m_SortingColumn.Text = "<< " & m_SortingColumn.Text
        End If

        ' Create a comparer.
        myListView.ListViewItemSorter = New ListViewComparer(e.Column, sort_order)

        ' Sort.
        myListView.Sort()

        ' Rebuild for a new alternative color
        Dim pair As Boolean = False
        ' Sorting moves items, so the colours are reapplied by position: the first row gets the
        ' window colour, then AliceBlue, and so on in turn.
        For r = 0 To myListView.Items.Count - 1
            If pair Then
                myListView.Items(r).BackColor = Color.AliceBlue
            Else
                myListView.Items(r).BackColor = SystemColors.Window
            End If

            pair = Not pair
        Next

    End Sub

    Private Sub btnAddRebateCode_Click(sender As Object, e As EventArgs) Handles btnAddRebateCode.Click
        Try
            Dim rebateCode As String = InputBox(String.Format(My.Resources.NewRebateCode, SelectedManufacturerCode))
            ' InputBox returns an empty string on cancel, so nothing is added.
            If Not String.IsNullOrEmpty(rebateCode) Then
                QDAPI.Rebates.AddRebateCode(_rebatesFileName, SelectedManufacturerCode, rebateCode, SelectedVersion, SelectedRebatesDate)
                ' Reloads the grid so the new code appears with its database RowID.
                LoadRebates(SelectedManufacturerCode, SelectedVersion, SelectedRebatesDate)
            End If

        Catch ex As Exception
            If ConnectionManager.IsUniqueConstraintViolation(ex) Then
                MessageBox.Show(My.Resources.RebateCodeAlreadyExists, "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                Utility.MyError(ex, True)
            End If

        End Try
    End Sub

    Private Sub btnImportRebates_Click(sender As Object, e As EventArgs) Handles btnImportRebates.Click
        Dim textWB As IWorkbook = Nothing

        Try
            Dim ofdFiles As New OpenFileDialog
            ofdFiles.Filter = My.Resources.XLS_XLSX_Filter
            ofdFiles.CheckFileExists = True
            ofdFiles.FileName = SelectedManufacturerCode & "_Rebates.xlsx"

            If ofdFiles.ShowDialog = DialogResult.OK Then
                textWB = Utility.OpenWorkbook(ofdFiles.FileName)

                ' The imported workbook must contain a worksheet named "Rebates", the name
                ' InitializeHeader gives to the grid sheet.
                Dim rebatesWsht As IWorksheet = textWB.Worksheets("Rebates")
                If rebatesWsht IsNot Nothing Then
                    QDAPI.Rebates.ImportRebates(_rebatesFileName, SelectedManufacturerCode, SelectedRebatesDate, SelectedVersion, rebatesWsht)
                    ' Reloads the grid from the database so it shows the imported values.
                    LoadRebates(SelectedManufacturerCode, SelectedVersion, SelectedRebatesDate)
                    MessageBox.Show(My.Resources.RebatesUpdated, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show(My.Resources.RebatesWorksheetMissing, "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            ' The workbook is closed here whether or not an exception occurs.
            LorsaTro.Common.CommonUtility.CloseWorkbook(textWB)
        End Try

    End Sub

    Private Sub frmRebateEditor_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        ' Opens the help topic for editing a rebate base, and marks the event handled so the
        ' default help handling doesn't run.
        clHelp.GetHelp(Me, "How_to_Edit_a_Rebate_Base", "")
        hlpevent.Handled = True
    End Sub
End Class
