' Keeps a list of at most 25 named bookmarks for an estimate and lets the user jump back to a
' marked cell in the minutes or in the condensed or expanded WBS view. Bookmarks live in a fixed
' array that is serialized to XML and stored in the estimate under the "#BOOKMARKS#" blob key.
' That array is reloaded on construction and saved after every add or remove. Adding first looks
' up the target row's Guid in the SQLite estimate database. Reaching a bookmark uses that Guid to
' find the row's current task index and position, then hands off to the estimate form's
' navigation.
Imports System.IO
Imports System.Xml.Serialization
Imports MelneRia

Namespace Quick_Devis.NET
Public Class frmBookMarklist
    ''' <summary>
    ''' Records which view a bookmark was made in, and SelectBookmark uses it to choose between
    ''' minutes navigation and BoQ navigation.
    ''' </summary>
    Public Enum EFromWhere
        Minutes
        CondensedWBS
        ExpandedWBS
    End Enum
    ''' <summary>
    ''' For WBS bookmarks RowNumber holds 1 for a total row and 0 otherwise, and ColumnMnemonic is
    ''' empty. UniqueID is the list key, and an empty UniqueID marks a free slot.
    ''' </summary>
    Public Structure MinuteBookmark
        Public Name As String
        Public ID24 As String
        Public RowNumber As Integer
        Public ColumnMnemonic As String
        Public RelativeColumnPosition As Integer
        Public UniqueID As String
        Public Guid As String
        Public FromWhere As EFromWhere
    End Structure
    Private estimate As QDAPI.Estimate
    ''' <summary>
    ''' Holds slots 0 to 24, which is 25 entries. Add and remove keep the filled slots packed from
    ''' index 0, so the first empty UniqueID ends the used part.
    ''' </summary>
    Private BookMarksTable(24) As MinuteBookmark
    Sub New(ByVal frmestimate As frmEstimate)
        InitializeComponent()
        _FrmEstimate = frmestimate
        estimate = frmestimate.MatchingEstimate
        btnReach.Enabled = False
        btnRemove.Enabled = False
        ' Must run after estimate is set, because reading the blob goes through it.
        ReadBookmarkListFromBlob()
        ListView1.View = View.Details
        ListView1.LabelEdit = False
        ListView1.AllowColumnReorder = False
        ListView1.CheckBoxes = False
        ListView1.FullRowSelect = True
        ListView1.GridLines = False
        ListView1.Sorting = System.Windows.Forms.SortOrder.Ascending
        ListView1.HeaderStyle = ColumnHeaderStyle.None
        ' Sets the single column to the form width less 30 so the name fills the row. The hidden
        ' second subitem carries the UniqueID.
        ListView1.Columns.Item(0).Width = Me.Width - 30
    End Sub
    Friend Sub RefreshList()
        Dim item As ListViewItem
        Dim row As Integer

        ListView1.Items.Clear()
        For row = 0 To 24
            ' Relies on filled slots being contiguous from index 0, so every slot after the first
            ' empty one is skipped.
            If BookMarksTable(row).UniqueID = "" Then Exit For
            item = New ListViewItem(BookMarksTable(row).Name, 0)
            item.SubItems.Add(BookMarksTable(row).UniqueID)
            ListView1.Items.Add(item)
        Next
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Alternates row backgrounds: item 0 gets SystemColors.Window and item 1 gets AliceBlue, and
    ''' the pattern repeats from there.
    ''' </summary>
    Private Sub RepaintLineColor(ByRef List As ListView)
        Dim i As Integer
        Dim colorindex As Boolean
        With List
            For i = 0 To .Items.Count - 1
                If colorindex Then
                    .Items(i).BackColor = Color.AliceBlue
                Else
                    .Items(i).BackColor = SystemColors.Window
                End If
                colorindex = Not colorindex
            Next
        End With
    End Sub

    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
        SelectBookmark()
    End Sub

    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged
        CheckButtons()
    End Sub
    ''' <summary>
    ''' Reach and Remove are enabled together, only while at least one list item is selected.
    ''' </summary>
    Private Sub CheckButtons()
        If ListView1.SelectedItems.Count > 0 Then
            btnReach.Enabled = True
            btnRemove.Enabled = True
        Else
            btnReach.Enabled = False
            btnRemove.Enabled = False
        End If
    End Sub

    Private Sub btnReach_Click(sender As Object, e As EventArgs) Handles btnReach.Click
        SelectBookmark()
    End Sub

    ''' <summary>
    ''' Finds the selected entry by UniqueID, resolves its current location through the database,
    ''' and then dispatches to SelectInMinutes or SelectInWBS. If no slot matches, the user gets the
    ''' "no longer available" message.
    ''' </summary>
    Private Sub SelectBookmark()
        Dim uniqueid As String
        ' Navigation is skipped with no message while either workbook is embedded.
        If _FrmEstimate.clBoq IsNot Nothing AndAlso _FrmEstimate.clBoq.IsEmbeddedWorkbook Then Exit Sub
        If _FrmEstimate.clMinutes IsNot Nothing AndAlso _FrmEstimate.clMinutes.IsEmbeddedWorkbook Then Exit Sub
        If ListView1.SelectedItems.Count > 0 Then
            uniqueid = ListView1.SelectedItems.Item(0).SubItems(1).Text
            If uniqueid <> "" Then
                Dim found As Boolean = False
                Dim TaskID As String = ""
                Dim LineNumberInDB As Integer = -1
                Dim ColumnMnemonic As String = ""
                Dim RelativeColumnInTimeFrames As Integer = -1
                Dim GuidID As String = ""
                ' Each entry is routed by its stored FromWhere, with or without a Guid.
                Dim FromWhere As EFromWhere = EFromWhere.Minutes
                Dim rowInCondensed As Integer = -1
                For x As Integer = 0 To 24
                    If BookMarksTable(x).UniqueID = uniqueid Then
                        GuidID = BookMarksTable(x).Guid
                        TaskID = BookMarksTable(x).ID24
                        LineNumberInDB = BookMarksTable(x).RowNumber
                        FromWhere = BookMarksTable(x).FromWhere
                        ' A minutes entry with no Guid skips the lookup and uses its stored ID24
                        ' and RowNumber as is.
                        If GuidID <> "" OrElse FromWhere <> EFromWhere.Minutes Then
                            If FromWhere = EFromWhere.Minutes Then
                                Dim cmd As New SQLite.SQLiteDataAdapter("Select Taskindex, LineNumber from Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND Guid = @Guid", estimate.EstimateConnection)
                                cmd.SelectCommand.Parameters.AddWithValue("@Guid", GuidID)
                                Dim result As New DataTable
                                cmd.Fill(result)
                                cmd.Dispose()
                                ' Stored values are replaced only when exactly one matching row
                                ' exists in the current progress statement. With zero or several
                                ' rows, the saved task and line are used.
                                If result.Rows.Count = 1 Then
                                    TaskID = CStr(result.Rows(0).Item(0))
                                    LineNumberInDB = CInt(result.Rows(0).Item(1))
                                End If
                            Else
                                ' With a Guid, the row is matched on BoQGuid; without one, it is
                                ' matched on BOQHexIndex using the stored ID24. Either way the
                                ' same @Guid parameter is used.
                                Dim cmd As New SQLite.SQLiteDataAdapter("Select BOQHexIndex, BOQPosOnScreen from BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & If(GuidID <> "", " AND BoQGuid = @Guid", " AND BOQHexIndex = @Guid"), estimate.EstimateConnection)
                                cmd.SelectCommand.Parameters.AddWithValue("@Guid", If(GuidID <> "", GuidID, TaskID))
                                Dim result As New DataTable
                                cmd.Fill(result)
                                cmd.SelectCommand.Dispose()
                                cmd.Dispose()
                                If result.Rows.Count = 1 Then
                                    TaskID = result.Rows(0).Item(0)
                                    ' Screen position is zero-based in the table, so it is shifted
                                    ' by one. If the lookup does not give exactly one row,
                                    ' rowInCondensed stays -1.
                                    rowInCondensed = result.Rows(0).Item(1) + 1
                                End If
                            End If
                        End If
                        ColumnMnemonic = BookMarksTable(x).ColumnMnemonic
                        RelativeColumnInTimeFrames = BookMarksTable(x).RelativeColumnPosition

                        If FromWhere = EFromWhere.Minutes Then
                            SelectInMinutes(TaskID, LineNumberInDB, ColumnMnemonic, RelativeColumnInTimeFrames)
                        Else
                            ' LineNumberInDB = 1 turns the stored RowNumber back into the
                            ' total-row flag. For example, AddWBSBookmark with total=True stored
                            ' 1, so totalrow is True here.
                            SelectInWBS(TaskID, rowInCondensed, RelativeColumnInTimeFrames, LineNumberInDB = 1, FromWhere)
                        End If
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then MsgBox(My.Resources.Resources.BookmarkNoLongerAvailable, vbExclamation)
            Else
                MsgBox(My.Resources.Resources.BookmarkNoLongerAvailable, vbExclamation)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rejects entries whose task index is not 24 characters, whose line is negative, or whose
    ''' mnemonic is empty. It then opens the view, searches the LineNumber column to make that row
    ''' active, and picks the column.
    ''' </summary>
    Private Sub SelectInMinutes(ByVal HexID As String, ByVal LineNumber As Integer, ByVal ColumnMnemonic As String, ByVal PositionInTimeFrames As Integer)
        If Len(HexID) <> 24 OrElse LineNumber < 0 OrElse ColumnMnemonic = "" Then
            MsgBox(My.Resources.Resources.BookmarkNoLongerAvailable, vbExclamation)
            Exit Sub
        End If
        _FrmEstimate.Select()
        ' An all-Z task index opens the Hat view through SwitchToHat, and an all-Y index goes
        ' through ShowLineInDbase. Any other index opens its own minutes view.
        If HexID = "ZZZZZZZZZZZZZZZZZZZZZZZZ" Then
            _FrmEstimate.SwitchToHat(HexID = "YYYYYYYYYYYYYYYYYYYYYYYY", HexID = "ZZZZZZZZZZZZZZZZZZZZZZZZ")
        Else
            _FrmEstimate.SwitchToMinutes(HexID = "YYYYYYYYYYYYYYYYYYYYYYYY", HexID = "ZZZZZZZZZZZZZZZZZZZZZZZZ")
        End If
        Try

            If HexID = "ZZZZZZZZZZZZZZZZZZZZZZZZ" Then
                _FrmEstimate.clMinutes.OpenView(clMinutes.ViewType.Hat, , , True)
            ElseIf HexID = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                _FrmEstimate.ShowLineInDbase(LineNumber)
            Else
                _FrmEstimate.clMinutes.OpenView(HexID)
            End If

            ' Searches the current view, not the whole estimate, for an exact whole-word match of
            ' the line number, which moves the active cell to that row.
            Dim mySearchData As clMinutes.SearchData
            mySearchData.OptionInWholeEstimate = False
            mySearchData.ColumnID = "LineNumber"
            mySearchData.OptionMatch = True
            mySearchData.OptionWholeWord = True
            mySearchData.text = LineNumber.ToString

            _FrmEstimate.clMinutes.Search(mySearchData, True)
            Dim appelee As String = ""
            Dim cpt As Integer = 0
            With _FrmEstimate.wbViewMinutes.ActiveWorksheet
                ' Scans columns left to right until a ColumnID is empty or unreadable, counting
                ' the columns whose ColumnID equals the mnemonic.
                For a As Integer = 1 To .UsedRange.ColumnCount - 1
                    Try
                        appelee = _FrmEstimate.clMinutes.VarInfoOnPosition(a).ColumnID
                    Catch
                        Exit For
                    End Try
                    If appelee = "" Then Exit For
                    If appelee = ColumnMnemonic Then
                        ' PositionInTimeFrames is a zero-based occurrence count. For example, with
                        ' a value of 2 and the mnemonic at columns 5, 9 and 13, column 13 on the
                        ' active row is selected.
                        If cpt >= PositionInTimeFrames Then
                            .Cells(_FrmEstimate.wbViewMinutes.ActiveCell.Row, a).Select()
                            Exit For
                        Else
                            cpt += 1
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            MsgBox(ex.Message, vbExclamation)
        Finally
            ' Gives focus back to the bookmark form whether navigation worked or failed.
            Me.Select()
        End Try
    End Sub
    ''' <summary>
    ''' Switches the estimate form to the condensed view (True) or the expanded view (False), then
    ''' lets clBoq place the cursor. The Minutes value matches neither case, so no view switch
    ''' happens.
    ''' </summary>
    Private Sub SelectInWBS(ByVal HexID As String, ByVal RowInCondensed As Integer, ByVal ColumnID As Integer, ByVal totalrow As Boolean, ByVal FromWhere As EFromWhere)
        _FrmEstimate.Select()
        Select Case FromWhere
            Case EFromWhere.CondensedWBS
                _FrmEstimate.SwitchToBoQ(True)
            Case EFromWhere.ExpandedWBS
                _FrmEstimate.SwitchToBoQ(False)
        End Select
        _FrmEstimate.clBoq.NavigateToTaskAndRow(HexID, RowInCondensed, ColumnID, totalrow, True)
        Me.Select()
    End Sub
    ''' <summary>
    ''' Each pass removes the first selected ListView item, which shrinks SelectedItems until the
    ''' loop ends. The table and blob are then brought in line.
    ''' </summary>
    Private Sub btnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click
        Dim uniqueid As String
        Dim unsecableid As Integer

        While ListView1.SelectedItems.Count > 0
            uniqueid = ListView1.SelectedItems.Item(0).SubItems(1).Text
            If uniqueid <> "" Then
                For unsecableid = 0 To 24
                    If BookMarksTable(unsecableid).UniqueID = uniqueid Then
                        ' Shifts later slots up by one to close the gap. For example, removing
                        ' slot 3 of 5 moves slot 4 into 3, and empty slots move up behind it.
                        For sort As Integer = unsecableid To 23
                            BookMarksTable(sort) = BookMarksTable(sort + 1)
                        Next
                        ' Slot 24 would otherwise still hold a copy of slot 23. Clearing UniqueID
                        ' marks it free for RefreshList and AddBookmark.
                        BookMarksTable(24).ID24 = ""
                        BookMarksTable(24).Guid = ""
                        BookMarksTable(24).Name = ""
                        BookMarksTable(24).RelativeColumnPosition = 0
                        BookMarksTable(24).RowNumber = 0
                        BookMarksTable(24).UniqueID = ""
                        ListView1.SelectedItems.Item(0).Remove()
                        Exit For
                    End If
                Next
            End If
        End While
        CheckButtons()
        StoreBookmarkListToBlob()
    End Sub

    ''' <summary>
    ''' Serializes the whole 25-slot array, empty slots included, to XML. The XML is stored as UTF-8
    ''' bytes under "#BOOKMARKS#", and failures are reported in a message box rather than thrown.
    ''' </summary>
    Friend Sub StoreBookmarkListToBlob()
        Dim Serializer As XmlSerializer
        Dim Value As StringWriter
        Dim DataByte() As Byte
        Try
            Serializer = New XmlSerializer(BookMarksTable.GetType)
            Value = New StringWriter
            Serializer.Serialize(Value, BookMarksTable)
            DataByte = System.Text.Encoding.UTF8.GetBytes(Value.ToString)
            estimate.SaveBlobToEnviron("#BOOKMARKS#", DataByte, 0, True)
        Catch ex As Exception
            MsgBox(My.Resources.Resources.CannotStoreBookmark & vbCrLf & vbCrLf & ex.Message, vbExclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Reads with the same key, arguments and UTF-8 encoding that StoreBookmarkListToBlob writes
    ''' with.
    ''' </summary>
    Friend Sub ReadBookmarkListFromBlob()
        Dim Deserializer As XmlSerializer
        Dim Value As StringReader
        Dim DataByte() As Byte
        Dim DataStr As String
        Try
            DataByte = estimate.GetBlobFromEnviron("#BOOKMARKS#", 0, True)

            ' With no stored blob, the table keeps its default empty slots.
            If Not IsNothing(DataByte) Then
                DataStr = System.Text.Encoding.UTF8.GetString(DataByte)
                Deserializer = New XmlSerializer(BookMarksTable.GetType)
                Value = New StringReader(DataStr)
                BookMarksTable = CType(Deserializer.Deserialize(Value), MinuteBookmark())
            End If
        Catch ex As Exception
            MsgBox(My.Resources.Resources.CannotReadBookmark & vbCrLf & vbCrLf & ex.Message, vbExclamation)
        End Try
    End Sub
    Public Sub AddWBSBookmark(ByVal TaskId As String, ByVal ColumnUniqueID As Integer, ByVal BookmarkName As String, ByVal total As Boolean, ByVal FromWhere As EFromWhere)
        ' Passes the total-row flag through the line-number slot as 1 or 0 and the column id
        ' through the relative-position slot. The mnemonic is left empty.
        AddBookmark(TaskId, If(total, 1, 0), "", ColumnUniqueID, BookmarkName, FromWhere)
    End Sub

    Public Sub AddMinutesBookmark(ByVal TaskId As String, ByVal LineNumber As Integer, ByVal ColMnemonic As String, ByVal ColRelativePosition As Integer, ByVal BookmarkName As String)
        AddBookmark(TaskId, LineNumber, ColMnemonic, ColRelativePosition, BookmarkName, EFromWhere.Minutes)
    End Sub
    ''' <summary>
    ''' Fills slots in this order: a slot pointing at the same cell is overwritten, otherwise the
    ''' first free slot is used. When all 25 are taken, every entry shifts down, the entry in slot
    ''' 24 is dropped, and the new bookmark goes into slot 0.
    ''' </summary>
    Private Sub AddBookmark(ByVal TaskId As String, ByVal LineNumber As Integer, ByVal ColMnemonic As String, ByVal ColRelativePosition As Integer, ByVal BookmarkName As String, ByVal FromWhere As EFromWhere)

        Dim GuidID As String = ""
        Dim GuidStr As String
        Dim GuidCmd As New SQLite.SQLiteCommand("", estimate.EstimateConnection)
        Dim ObjResult As Object
        If FromWhere = EFromWhere.Minutes Then
            GuidCmd.CommandText = "Select Guid From Minutes where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND TaskIndex = @TaskId AND Linenumber = " & LineNumber
        Else
            GuidCmd.CommandText = "Select BoQGuid From BoQ where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BoQHexIndex = @TaskId"
        End If
        GuidCmd.Parameters.AddWithValue("@TaskId", TaskId)
        ObjResult = GuidCmd.ExecuteScalar
        ' A missing or NULL Guid leaves GuidID empty, so this bookmark can only be matched later
        ' by its stored task and line.
        If ObjResult IsNot Nothing AndAlso Not IsDBNull(ObjResult) Then GuidID = ObjResult.ToString
        GuidCmd.Dispose()
        Dim bn As String = InputBox(My.Resources.Resources.BookmarkName, My.Resources.Resources.BookmarkName2, BookmarkName)
        ' InputBox returns an empty string on Cancel, so a cancelled or blank name adds nothing.
        If bn.Trim = "" Then Exit Sub
        bn = bn.Trim
        bn = bn.Replace(vbLf, "")
        bn = bn.Replace(vbCr, "")
        ' For example, a 250-character name becomes its first 200 characters plus "...", for 203
        ' in total.
        If Len(bn) > 200 Then bn = Strings.Left(bn, 200) & "..."

        Dim gui As Guid = System.Guid.NewGuid
        Dim found, changed As Boolean

        GuidStr = gui.ToString
        ' Every write creates a fresh 32-character uppercase hex key, so overwriting a slot also
        ' gives it a new UniqueID.
        GuidStr = GuidStr.Replace("-", "").Trim.ToUpper

        found = False
        changed = False

        For x As Integer = 0 To 24
            ' A slot counts as the same target if it shares a non-empty Guid. For a Guid-less
            ' minutes slot, it counts if it shares the task and line.
            If (BookMarksTable(x).Guid <> "" AndAlso BookMarksTable(x).Guid = GuidID) OrElse (FromWhere = EFromWhere.Minutes AndAlso BookMarksTable(x).Guid = "" AndAlso BookMarksTable(x).ID24 = TaskId AndAlso BookMarksTable(x).RowNumber = LineNumber) Then
                If BookMarksTable(x).ColumnMnemonic = ColMnemonic AndAlso BookMarksTable(x).RelativeColumnPosition = ColRelativePosition Then
                    ' WBS entries must also agree on the total-row flag stored in RowNumber.
                    ' Minutes entries already matched it through the line check above.
                    If FromWhere = EFromWhere.Minutes OrElse BookMarksTable(x).RowNumber = LineNumber Then
                        BookMarksTable(x).Guid = GuidID
                        BookMarksTable(x).FromWhere = FromWhere
                        BookMarksTable(x).ID24 = TaskId
                        BookMarksTable(x).Name = bn
                        BookMarksTable(x).RowNumber = LineNumber
                        BookMarksTable(x).ColumnMnemonic = ColMnemonic
                        BookMarksTable(x).RelativeColumnPosition = ColRelativePosition
                        BookMarksTable(x).UniqueID = GuidStr
                        changed = True
                        found = True
                        Exit For
                    End If
                End If
            End If
        Next
        If Not found Then
            For x As Integer = 0 To 24
                If BookMarksTable(x).UniqueID = "" Then
                    BookMarksTable(x).Guid = GuidID
                    BookMarksTable(x).FromWhere = FromWhere
                    BookMarksTable(x).ID24 = TaskId
                    BookMarksTable(x).Name = bn
                    BookMarksTable(x).RowNumber = LineNumber
                    BookMarksTable(x).ColumnMnemonic = ColMnemonic
                    BookMarksTable(x).RelativeColumnPosition = ColRelativePosition
                    BookMarksTable(x).UniqueID = GuidStr
                    changed = True
                    found = True
                    Exit For
                End If
            Next
        End If
        ' The table is full, so every slot moves down one and the former slot 24 is lost.
        If Not found Then
            For x As Integer = 24 To 1 Step -1
                BookMarksTable(x) = BookMarksTable(x - 1)
            Next
            BookMarksTable(0).Guid = GuidID
            BookMarksTable(0).FromWhere = FromWhere
            BookMarksTable(0).ID24 = TaskId
            BookMarksTable(0).Name = bn
            BookMarksTable(0).RowNumber = LineNumber
            BookMarksTable(0).ColumnMnemonic = ColMnemonic
            BookMarksTable(0).RelativeColumnPosition = ColRelativePosition
            BookMarksTable(0).UniqueID = GuidStr
            changed = True
        End If

        ' The list is rebuilt only while the form is shown, but the table is saved every time.
        If changed AndAlso Me.Visible Then
            RefreshList()
        End If
        StoreBookmarkListToBlob()
    End Sub
    Private Sub frmBookmark_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        clHelp.GetHelp(Me, "Bookmark")
        ' Marks the help request as handled so it does not pass on to parent controls.
        hlpevent.Handled = True
    End Sub
End Class
End Namespace
