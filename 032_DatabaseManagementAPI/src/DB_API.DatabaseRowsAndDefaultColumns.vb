' Turns free-field records into database rows, writes or refreshes the built-in column layout, and
' saves or deletes the free fields of a row, all on the shared SQLite Connection of DB_API.
' GetDBRowsFromFFs groups free fields by Guid into DatabaseRow objects. SaveDatabaseRow and
' DeleteDatabaseRow walk a row's LstFreeFields and pass each one to Save or Delete. CreateColumns
' either inserts the default column definitions plus one tab record per group, or merges those
' defaults into the columns already loaded in LstColumns. The save and delete methods take an
' optional command: if one is supplied, they run on it and leave commit and connection to the
' caller; if not, they open the connection, wrap the work in their own transaction and close the
' connection afterwards.
Imports System.Data.SQLite
Imports MelneRia
Imports SpreadsheetGear


Partial Public Class DB_API

    'Creates DatabaseRows from a list of FreeFields
    Public Function GetDBRowsFromFFs(lstFreeFields As List(Of FreeField)) As List(Of DatabaseRow)
        ' Builds one DatabaseRow for each distinct BelongsToID greater than zero. Guid and
        ' GUIDParent come from the first Guid group seen for that ID, and the initializer sets
        ' only those two values and BelongsToID. For free fields with Guid A (BelongsToID 2), Guid
        ' B (BelongsToID 2) and Guid C (BelongsToID 0), the result is one row for A. B is skipped
        ' because ID 2 already has a row, and C because its ID is not above zero.
        Dim lstDBRows As New List(Of DatabaseRow)

        ' Any exception is reported through Utility.MyError and not rethrown. The caller then gets
        ' the rows built before the failure, which may be an empty list.
        Try
            ' Grouping by Guid puts all free fields of one record together. LINQ to Objects yields
            ' the groups in the order each Guid first appears, and that order decides which Guid
            ' is kept when two share a BelongsToID.
            Dim freeFieldsGroups = From ff In lstFreeFields
                                   Group By Key = ff.Guid Into Group

            For Each freeFieldsGroup In freeFieldsGroups
                'ffgtemp is only used to allow using ffg.BelongsToId in the query 
                Dim ffgTemp = freeFieldsGroup.Group.ElementAt(0)
                ' The Count = 0 test scans the rows built so far, which keeps BelongsToID unique
                ' in the returned list.
                If ffgTemp.belongsToID > 0 AndAlso (From matchingDBRow In lstDBRows
                                                    Where matchingDBRow.BelongsToID = ffgTemp.belongsToID).Count = 0 Then
                    ' filename is the shared class field, passed the same way to each Column
                    ' created below.
                    Dim Row = New DatabaseRow(filename) With {.BelongsToID = ffgTemp.belongsToID, .Guid = freeFieldsGroup.Key, .GUIDParent = ffgTemp.ParentGUID}
                    lstDBRows.Add(Row)
                End If
            Next

        Catch ex As Exception
            Utility.MyError(ex, False)
        End Try

        ' The return sits outside the Try, so the list is returned whether or not an exception
        ' occurred.
        Return lstDBRows

    End Function

    'Create or update columns from a list of columns
    Public Sub CreateColumns(create As Boolean, SQLcommand As SQLiteCommand, Optional belongsToID As Integer = -1)
        ' True when the caller passed no command. In that case the Finally block disposes whatever
        ' command was created and closes the connection.
        Dim InTransaction As Boolean = SQLcommand Is Nothing
        Try

            ' newColumns holds the built-in definitions for the groups that belongsToID selects. A
            ' value of -1 selects all six groups (0 to 5), a value from 0 to 5 selects one group,
            ' and any other value leaves the list empty, so nothing is written. With -1 the list
            ' holds 47 columns: 13, 6, 7, 10, 10 and 1 for groups 0 through 5.
            Dim newColumns As New List(Of Column)

            If belongsToID = -1 OrElse belongsToID = 0 Then
                ' Group 0 positions start at 3. Customer, CostAccountant, ProjectManager and
                ' ProjectKind set IDToShow to 1, 3, 4 and 5. These are the BelongsToID values of
                ' the groups whose tab captions below use the same resources. Together with
                ' Company, they are the only group-0 columns marked IsFreeField.
                newColumns.Add(New Column(filename) With {.Mnemonic = "BoundDateTime", .NumberFormat = "m/d/yyyy h:mm", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_BoundDateTime, .BelongsToID = 0, .UseWhatEnum = UseWhat.datum, .Width = 15, .DoNotWordWrap = True, .Position = 3, .IsFreeField = False, .IsIdentifier = False, .Alignment = Alignment.Left})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Company", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Company, .BelongsToID = 0, .UseWhatEnum = UseWhat.text, .Width = 25, .DoNotWordWrap = False, .Position = 4, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "EstimateNumber", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_EstimateNumber, .BelongsToID = 0, .UseWhatEnum = UseWhat.text, .Width = 25, .DoNotWordWrap = True, .Position = 5, .IsFreeField = False, .IsIdentifier = True})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Title", .ReadWrite = SheetLogic.Writable, .FirstHeader = My.Resources.Resources.Manage_Title, .BelongsToID = 0, .UseWhatEnum = UseWhat.text, .Width = 40, .DoNotWordWrap = False, .Position = 6, .IsFreeField = False, .IsIdentifier = True})
                newColumns.Add(New Column(filename) With {.Mnemonic = "PostponedDateTime", .NumberFormat = "m/d/yyyy h:mm", .ReadWrite = SheetLogic.Writable, .FirstHeader = My.Resources.Resources.Manage_LimitDate, .BelongsToID = 0, .UseWhatEnum = UseWhat.datum, .Width = 15, .DoNotWordWrap = True, .Position = 7, .IsFreeField = False, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "EstimatedPrice", .ReadWrite = SheetLogic.Writable, .FirstHeader = My.Resources.Resources.Manage_EstimatedPrice, .BelongsToID = 0, .UseWhatEnum = UseWhat.numeric, .Width = 18, .DoNotWordWrap = True, .Position = 8, .IsFreeField = False, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Price", .ReadWrite = SheetLogic.Writable, .FirstHeader = My.Resources.Resources.Manage_Price, .BelongsToID = 0, .UseWhatEnum = UseWhat.numeric, .Width = 15, .DoNotWordWrap = True, .Position = 9, .IsFreeField = False, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Currency", .ReadWrite = SheetLogic.Writable, .FirstHeader = My.Resources.Resources.Manage_EstimatedPriceCurrency, .BelongsToID = 0, .UseWhatEnum = UseWhat.text, .Width = 15, .DoNotWordWrap = True, .Position = 10, .IsFreeField = False, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "lastqdvpath", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_QDVPath, .BelongsToID = 0, .UseWhatEnum = UseWhat.text, .Width = 25, .DoNotWordWrap = True, .Position = 11, .IsFreeField = False, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Customer", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Customer, .BelongsToID = 0, .IDToShow = 1, .UseWhatEnum = UseWhat.text, .Width = 25, .DoNotWordWrap = False, .Position = 12, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "CostAccountant", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_CostAccountant, .BelongsToID = 0, .IDToShow = 3, .UseWhatEnum = UseWhat.text, .Width = 25, .DoNotWordWrap = False, .Position = 13, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "ProjectManager", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_ProjectManager, .BelongsToID = 0, .IDToShow = 4, .UseWhatEnum = UseWhat.text, .Width = 25, .DoNotWordWrap = False, .Position = 14, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "ProjectKind", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_ProjectKind, .BelongsToID = 0, .IDToShow = 5, .UseWhatEnum = UseWhat.text, .Width = 25, .DoNotWordWrap = False, .Position = 15, .IsFreeField = True, .IsIdentifier = False})
            End If

            ' Groups 1 to 5 number their positions from 2 and mark every column IsFreeField.
            ' Positions within a group are distinct, which the position swap in the update branch
            ' relies on.
            If belongsToID = -1 OrElse belongsToID = 1 Then
                newColumns.Add(New Column(filename) With {.Mnemonic = "CustomerNr", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_CustomerNr, .BelongsToID = 1, .UseWhatEnum = UseWhat.text, .Width = 20, .DoNotWordWrap = True, .Position = 2, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Company", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Company, .BelongsToID = 1, .UseWhatEnum = UseWhat.text, .Width = 25, .DoNotWordWrap = False, .Position = 3, .IsFreeField = True, .IsIdentifier = True})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Address", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Address, .BelongsToID = 1, .UseWhatEnum = UseWhat.text, .Width = 40, .DoNotWordWrap = True, .Position = 4, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "ZipCode", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_ZipCode, .BelongsToID = 1, .UseWhatEnum = UseWhat.numeric, .Width = 15, .DoNotWordWrap = True, .Position = 5, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "City", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_City, .BelongsToID = 1, .UseWhatEnum = UseWhat.text, .Width = 25, .DoNotWordWrap = True, .Position = 6, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Country", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Country, .BelongsToID = 1, .UseWhatEnum = UseWhat.text, .Width = 20, .DoNotWordWrap = True, .Position = 7, .IsFreeField = True, .IsIdentifier = False})
            End If

            If belongsToID = -1 OrElse belongsToID = 2 Then
                newColumns.Add(New Column(filename) With {.Mnemonic = "ContactNr", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_ContactNr, .BelongsToID = 2, .UseWhatEnum = UseWhat.text, .Width = 20, .DoNotWordWrap = True, .Position = 2, .IsFreeField = True, .IsIdentifier = False})
                ' Only the three Gender columns set ListBoxData, and all three use the same
                ' resource.
                newColumns.Add(New Column(filename) With {.Mnemonic = "Gender", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Gender, .BelongsToID = 2, .UseWhatEnum = UseWhat.text, .Width = 12, .DoNotWordWrap = False, .Position = 3, .IsFreeField = True, .IsIdentifier = False, .ListBoxData = My.Resources.Resources.Manage_MrMsSir})
                newColumns.Add(New Column(filename) With {.Mnemonic = "LastName", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_LastName, .BelongsToID = 2, .UseWhatEnum = UseWhat.text, .Width = 25, .DoNotWordWrap = False, .Position = 4, .IsFreeField = True, .IsIdentifier = True})
                newColumns.Add(New Column(filename) With {.Mnemonic = "FirstName", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_FirstName, .BelongsToID = 2, .UseWhatEnum = UseWhat.text, .Width = 25, .DoNotWordWrap = False, .Position = 5, .IsFreeField = True, .IsIdentifier = True})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Phone", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Phone, .BelongsToID = 2, .UseWhatEnum = UseWhat.text, .Width = 18, .DoNotWordWrap = True, .Position = 6, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Fax", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Fax, .BelongsToID = 2, .UseWhatEnum = UseWhat.text, .Width = 18, .DoNotWordWrap = True, .Position = 7, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Email", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Email, .BelongsToID = 2, .UseWhatEnum = UseWhat.text, .Width = 30, .DoNotWordWrap = True, .Position = 8, .IsFreeField = True, .IsIdentifier = False})
            End If

            If belongsToID = -1 OrElse belongsToID = 3 Then
                newColumns.Add(New Column(filename) With {.Mnemonic = "Gender", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Gender, .BelongsToID = 3, .UseWhatEnum = UseWhat.text, .Width = 12, .DoNotWordWrap = False, .Position = 2, .IsFreeField = True, .IsIdentifier = True, .ListBoxData = My.Resources.Resources.Manage_MrMsSir})
                newColumns.Add(New Column(filename) With {.Mnemonic = "LastName", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_LastName, .BelongsToID = 3, .UseWhatEnum = UseWhat.text, .Width = 25, .DoNotWordWrap = False, .Position = 3, .IsFreeField = True, .IsIdentifier = True})
                newColumns.Add(New Column(filename) With {.Mnemonic = "FirstName", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_FirstName, .BelongsToID = 3, .UseWhatEnum = UseWhat.text, .Width = 25, .DoNotWordWrap = False, .Position = 4, .IsFreeField = True, .IsIdentifier = True})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Address", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Address, .BelongsToID = 3, .UseWhatEnum = UseWhat.text, .Width = 40, .DoNotWordWrap = True, .Position = 5, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "ZipCode", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_ZipCode, .BelongsToID = 3, .UseWhatEnum = UseWhat.numeric, .Width = 15, .DoNotWordWrap = True, .Position = 6, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "City", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_City, .BelongsToID = 3, .UseWhatEnum = UseWhat.text, .Width = 25, .DoNotWordWrap = True, .Position = 7, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Country", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Country, .BelongsToID = 3, .UseWhatEnum = UseWhat.text, .Width = 20, .DoNotWordWrap = True, .Position = 8, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Phone", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Phone, .BelongsToID = 3, .UseWhatEnum = UseWhat.text, .Width = 18, .DoNotWordWrap = True, .Position = 9, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Fax", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Fax, .BelongsToID = 3, .UseWhatEnum = UseWhat.text, .Width = 18, .DoNotWordWrap = True, .Position = 10, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Email", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Email, .BelongsToID = 3, .UseWhatEnum = UseWhat.text, .Width = 30, .DoNotWordWrap = True, .Position = 11, .IsFreeField = True, .IsIdentifier = False})

            End If

            If belongsToID = -1 OrElse belongsToID = 4 Then
                newColumns.Add(New Column(filename) With {.Mnemonic = "Gender", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Gender, .BelongsToID = 4, .UseWhatEnum = UseWhat.text, .Width = 12, .DoNotWordWrap = False, .Position = 2, .IsFreeField = True, .IsIdentifier = True, .ListBoxData = My.Resources.Resources.Manage_MrMsSir})
                newColumns.Add(New Column(filename) With {.Mnemonic = "LastName", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_LastName, .BelongsToID = 4, .UseWhatEnum = UseWhat.text, .Width = 25, .DoNotWordWrap = False, .Position = 3, .IsFreeField = True, .IsIdentifier = True})
                newColumns.Add(New Column(filename) With {.Mnemonic = "FirstName", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_FirstName, .BelongsToID = 4, .UseWhatEnum = UseWhat.text, .Width = 25, .DoNotWordWrap = False, .Position = 4, .IsFreeField = True, .IsIdentifier = True})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Address", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Address, .BelongsToID = 4, .UseWhatEnum = UseWhat.text, .Width = 40, .DoNotWordWrap = True, .Position = 5, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "ZipCode", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_ZipCode, .BelongsToID = 4, .UseWhatEnum = UseWhat.numeric, .Width = 15, .DoNotWordWrap = True, .Position = 6, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "City", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_City, .BelongsToID = 4, .UseWhatEnum = UseWhat.text, .Width = 25, .DoNotWordWrap = True, .Position = 7, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Country", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Country, .BelongsToID = 4, .UseWhatEnum = UseWhat.text, .Width = 20, .DoNotWordWrap = True, .Position = 8, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Phone", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Phone, .BelongsToID = 4, .UseWhatEnum = UseWhat.text, .Width = 18, .DoNotWordWrap = True, .Position = 9, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Fax", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Fax, .BelongsToID = 4, .UseWhatEnum = UseWhat.text, .Width = 18, .DoNotWordWrap = True, .Position = 10, .IsFreeField = True, .IsIdentifier = False})
                newColumns.Add(New Column(filename) With {.Mnemonic = "Email", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_Email, .BelongsToID = 4, .UseWhatEnum = UseWhat.text, .Width = 30, .DoNotWordWrap = True, .Position = 11, .IsFreeField = True, .IsIdentifier = False})
            End If

            If belongsToID = -1 OrElse belongsToID = 5 Then
                ' Group 5 holds a single ProjectKind column, the record that group 0's ProjectKind
                ' column points to through IDToShow 5.
                newColumns.Add(New Column(filename) With {.Mnemonic = "ProjectKind", .ReadWrite = SheetLogic.LockedIfNotAdmin, .FirstHeader = My.Resources.Resources.Manage_ProjectKind, .BelongsToID = 5, .UseWhatEnum = UseWhat.text, .Width = 30, .DoNotWordWrap = False, .Position = 2, .IsFreeField = True, .IsIdentifier = True})
            End If

            ' Records which BelongsToID values have already had their permission and tab row
            ' written during this call, so each group gets them once.
            Dim GuidList As New List(Of Integer)

            ' When create is True, every definition is inserted without looking for existing rows.
            ' When create is False, the definitions are merged into the already loaded LstColumns
            ' inside a transaction of this method's own.
            If create Then

                ' A supplied command is used as it is, so the inserts join whatever transaction
                ' the caller holds on it. Only when no command is given does this method open the
                ' connection and create a command, which Finally then releases.
                If SQLcommand Is Nothing Then
                    If Connection.State <> ConnectionState.Open Then Connection.Open()
                    SQLcommand = New SQLiteCommand(Connection)
                End If


                For Each column In newColumns
                    ' Visible is written as the literal '1', so every inserted column starts
                    ' visible whatever the Column object's IsVisible holds.
                    SQLcommand.CommandText = "INSERT INTO XTendedFieldNames (InternalFieldName, DisplayedFieldName, UseWhat, IsFreeField, PositionOfField, Width, DoNotWordWrap, Visible, BelongsToID, IDToShow, IsIdentifier,ListBoxData, EntryAllowed, ParentColumn) " &
                         "VALUES (@InternalFieldName, @DisplayedFieldName, @UseWhat, @IsFreeField, @PositionOfField, @Width, @DoNotWordWrap, '1', @BelongsToID, @IDToShow, @IsIdentifier, @ListBoxData, @EntryAllowed, @ParentColumn)"
                    ' Parameters are cleared before and after each statement because one command
                    ' object is reused for every column insert, the permission call and the tab
                    ' insert. Leftover parameters would otherwise carry into the next statement.
                    SQLcommand.Parameters.Clear()
                    SQLcommand.Parameters.AddWithValue("@InternalFieldName", If(column.Mnemonic, ""))
                    ' The displayed name is taken from FirstHeaderAll, not from the FirstHeader
                    ' set in the definitions above.
                    SQLcommand.Parameters.AddWithValue("@DisplayedFieldName", If(column.FirstHeaderAll, ""))
                    ' Enum and Boolean values are stored as the text of GetHashCode. For a Boolean
                    ' this gives 1 for True and 0 for False, which is how IsFreeField,
                    ' DoNotWordWrap and IsIdentifier are written.
                    SQLcommand.Parameters.AddWithValue("@UseWhat", CStr(column.UseWhatEnum.GetHashCode))
                    SQLcommand.Parameters.AddWithValue("@IsFreeField", CStr(column.IsFreeField.GetHashCode))
                    SQLcommand.Parameters.AddWithValue("@PositionOfField", CStr(column.Position))
                    SQLcommand.Parameters.AddWithValue("@Width", CStr(column.Width))
                    SQLcommand.Parameters.AddWithValue("@DoNotWordWrap", CStr(column.DoNotWordWrap.GetHashCode))
                    SQLcommand.Parameters.AddWithValue("@BelongsToID", CStr(column.BelongsToID))
                    SQLcommand.Parameters.AddWithValue("@IDToShow", CStr(column.IDToShow))
                    SQLcommand.Parameters.AddWithValue("@IsIdentifier", CStr(column.IsIdentifier.GetHashCode))
                    SQLcommand.Parameters.AddWithValue("@ListBoxData", If(column.ListBoxData, ""))
                    SQLcommand.Parameters.AddWithValue("@EntryAllowed", CStr(column.ReadWrite.GetHashCode))
                    SQLcommand.Parameters.AddWithValue("@ParentColumn", If(column.ParentColumn, ""))
                    SQLcommand.ExecuteNonQuery()
                    SQLcommand.Parameters.Clear()

                    ' This runs on the first column of each group. newColumns keeps each group's
                    ' columns together, so every group gets exactly one permission and tab record.
                    If Not GuidList.Contains(column.BelongsToID) Then
                        GuidList.Add(column.BelongsToID)

                        ' SavePermission receives the group ID as text and "TRUE" on the same
                        ' command, so it shares the connection and any transaction the caller
                        ' holds.
                        SavePermission(column.BelongsToID.ToString, "TRUE", SQLcommand)
                        Dim Caption As String = ""
                        Dim ParentTabID As Integer = 0
                        Dim Position As Integer = 0
                        ' Tab positions run from 1 to 6 for groups 0 to 5. Only group 2 gets a
                        ' ParentTabID, set to 1, which links it to group 1, and its caption uses
                        ' the SubCustomer resource.
                        Select Case column.BelongsToID
                            Case 0
                                Position = 1
                                Caption = My.Resources.Resources.Manage_Estimate
                            Case 1
                                Position = 2
                                Caption = My.Resources.Resources.Manage_Customer
                            Case 2
                                ParentTabID = 1
                                Position = 3
                                Caption = My.Resources.Resources.Manage_SubCustomer
                            Case 3
                                Position = 4
                                Caption = My.Resources.Resources.Manage_CostAccountant
                            Case 4
                                Position = 5
                                Caption = My.Resources.Resources.Manage_ProjectManager
                            Case 5
                                Position = 6
                                Caption = My.Resources.Resources.Manage_ProjectKind
                        End Select
                        ' The color is built from red 176, green 224 and blue 230, then written as
                        ' the text of the Integer that ToArgb returns. Every tab gets this same
                        ' color.
                        Dim ColLightBlue As SpreadsheetGear.Color = SpreadsheetGear.Color.FromArgb(176, 224, 230)
                        Dim lightblue As Integer = ColLightBlue.ToArgb
                        SQLcommand.CommandText = "INSERT INTO XTendedTableValues (BelongsToID, TabPosition, Color, BelongsTo, ParentTabId) " &
                                                 "VALUES (@BelongsToID, @TabPosition, @Color, @BelongsTo, @ParentTabId)"
                        SQLcommand.Parameters.Clear()
                        SQLcommand.Parameters.AddWithValue("@BelongsToID", CStr(column.BelongsToID))
                        SQLcommand.Parameters.AddWithValue("@TabPosition", CStr(Position))
                        SQLcommand.Parameters.AddWithValue("@Color", CStr(lightblue))
                        SQLcommand.Parameters.AddWithValue("@BelongsTo", If(Caption, ""))
                        SQLcommand.Parameters.AddWithValue("@ParentTabId", CStr(ParentTabID))

                        SQLcommand.ExecuteNonQuery()
                        SQLcommand.Parameters.Clear()

                    End If

                Next

                ' Return leaves the create branch early, but the Finally block still runs and
                ' releases the command and connection opened above.
                Return
            Else
                ' The update branch always opens its own transaction and command on the shared
                ' connection. It does not use the SQLcommand parameter.
                If Connection.State <> ConnectionState.Open Then Connection.Open()

                ' The Using blocks dispose the command and transaction on both paths, after Commit
                ' and after Rollback.
                Using transaction = Connection.BeginTransaction()
                    Try
                        Using SQLcmd = New SQLiteCommand(Connection)
                            For Each column In newColumns

                                ' An existing column matches on BelongsToID and Mnemonic together,
                                ' so a stored header text that differs from the default is updated
                                ' below. LstColumns must already hold the stored columns.
                                Dim col = (From co In LstColumns
                                           Where co.BelongsToID = column.BelongsToID AndAlso co.Mnemonic = column.Mnemonic).FirstOrDefault

                                ' A default with no stored match is saved as a new column through
                                ' SaveColumnToDB. Unlike the create branch, no tab or permission
                                ' record is written for it.
                                If col Is Nothing Then
                                    col = column
                                    SaveColumnToDB(col, SQLcmd)
                                    Continue For
                                End If

                                ' When the default position differs, the column that now holds the
                                ' target position in the same group is moved to the matched
                                ' column's old position. This swap keeps positions in the group
                                ' distinct. For example, if stored Title sits at 9 and Price at 6,
                                ' Title's default of 6 moves Price to 9, and Title is set to 6
                                ' below.
                                If col.Position <> column.Position Then
                                    ' The matched column itself cannot be found here, because its
                                    ' position is known to differ from the target. Exit For limits
                                    ' the swap to the first match.
                                    For Each co In From c In LstColumns
                                                   Where c.BelongsToID = column.BelongsToID AndAlso c.Position = column.Position
                                        co.Position = col.Position
                                        UpdateColumnToDB(co, SQLcmd)
                                        Exit For
                                    Next
                                End If

                                ' Only these six properties are taken from the default. ReadWrite,
                                ' UseWhatEnum, ListBoxData, IDToShow and other stored settings
                                ' keep their stored values. The objects in LstColumns are changed
                                ' in place, so the loaded list shows these values before commit.
                                col.Position = column.Position
                                col.Mnemonic = column.Mnemonic
                                col.FirstHeader = column.FirstHeader
                                col.Width = column.Width
                                col.IsIdentifier = column.IsIdentifier
                                col.IsVisible = column.IsVisible
                                UpdateColumnToDB(col, SQLcmd)

                            Next
                        End Using

                        ' Commit runs only after every column has been processed, so a failure
                        ' anywhere above undoes all the saves, swaps and updates together.
                        transaction.Commit()
                    Catch ex As Exception
                        ' The failure ends here with a rollback and a message box. It is not
                        ' rethrown to the outer Catch or to the caller.
                        transaction.Rollback()
                        QDAPI.Common.MyMsgBoxForAPI(MainMessageError, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                    End Try
                End Using

            End If


        Catch ex As Exception
            ' Failures outside the update transaction, such as a failing insert in the create
            ' branch, are reported here without rethrowing. When no command was supplied, no
            ' transaction wraps those inserts, so the ones that already ran stay in the database.
            Utility.MyError(ex, False)
        Finally
            If InTransaction Then
                If SQLcommand IsNot Nothing Then SQLcommand.Dispose()
                If Connection.State = ConnectionState.Open Then Connection.Close()
            End If
        End Try
    End Sub

    'Save of freefields in database
    Public Sub SaveDatabaseRow(row As DatabaseRow, Optional cmd As SQLiteCommand = Nothing, Optional throwOnError As Boolean = False)
        ' usingTransaction is True when no command is passed. The method then owns the connection,
        ' a transaction and a command, and either commits all free fields of the row together or
        ' none of them. With a supplied command, the caller keeps control of the transaction and
        ' of the connection.
        Dim usingTransaction As Boolean = cmd Is Nothing

        Dim transaction As SQLiteTransaction = Nothing
        Dim command As SQLiteCommand
        If usingTransaction Then
            'Start transaction & associated command
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            transaction = Connection.BeginTransaction()
            command = New SQLiteCommand(Connection)
        Else
            'No transaction to be used, just set command to cmd variable
            command = cmd
        End If

        Try
            ' The row is logged before any write, so it appears in the log even when saving fails.
            logger.Info(row)

            'Save each freefield in associated FFs database
            For Each ff As FreeField In row.LstFreeFields
                ' Save also receives throwOnError. An exception that leaves Save ends the loop
                ' and, with this method's own transaction, rolls back the whole row.
                Save(ff, command, throwOnError)
            Next


            ' Nothing is committed here on a supplied command; the caller's transaction decides
            ' whether the saves persist.
            If usingTransaction Then
                command.Dispose()
                transaction.Commit()
            End If

        Catch ex As Exception
            ' Rollback and the message box apply only to this method's own transaction. Errors are
            ' always passed to MyError and are rethrown only when throwOnError is True.
            If usingTransaction Then
                transaction.Rollback()
                QDAPI.Common.MyMsgBoxForAPI(MainMessageError, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
            End If
            Utility.MyError(ex, False)
            If throwOnError Then Throw
        Finally
            If usingTransaction Then
                command.Dispose()
                transaction.Dispose()
            End If
            ' transaction is set only on the usingTransaction path, so the connection is closed
            ' only when this method began its own transaction.
            If Not transaction Is Nothing AndAlso Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
        End Try

    End Sub

    'Delete main freefield in database
    Public Sub DeleteDatabaseRow(row As DatabaseRow, Optional cmd As SQLiteCommand = Nothing, Optional throwOnError As Boolean = False)


        ' These are declared outside the Try so that Finally can dispose them. transation stays
        ' Nothing when a command is supplied, and both stay Nothing if opening the connection
        ' throws.
        Dim command As SQLiteCommand = Nothing
        Dim transation As SQLiteTransaction = Nothing
        Try
            'Open database if needed database is not in transaction
            If cmd Is Nothing AndAlso Connection.State <> ConnectionState.Open Then Connection.Open()

            'Use transaction if there is no command provided

            Dim useTransaction As Boolean = cmd Is Nothing
            If useTransaction Then
                transation = Connection.BeginTransaction()
                command = New SQLiteCommand(Connection)
            Else
                command = cmd
            End If

            'Delete each freefield in associated FFs database

            For Each ff As FreeField In row.LstFreeFields
                ' Every free field is deleted through Delete on the same command. With this
                ' method's own transaction, all deletions for the row commit or roll back
                ' together.
                Delete(ff, command, throwOnError)
            Next

            ' Commit is skipped on a supplied command; the caller's transaction decides whether
            ' the deletions persist.
            If useTransaction Then transation.Commit()

        Catch ex As Exception
            Utility.MyError(ex, False)
            ' Unlike SaveDatabaseRow, errors are rethrown whenever the caller supplied a command,
            ' even if throwOnError is False, so the caller's transaction sees the failure. With no
            ' command, they are rethrown only when throwOnError is True. No message box is shown
            ' here.
            If throwOnError OrElse Not cmd Is Nothing Then Throw
        Finally
            ' The connection is closed only when no command was supplied, matching the open above.
            ' Disposing an uncommitted transaction rolls it back.
            If cmd Is Nothing AndAlso command IsNot Nothing Then command.Dispose()
            If transation IsNot Nothing Then transation.Dispose()
            If cmd Is Nothing AndAlso Connection.State = ConnectionState.Open Then Connection.Close()
        End Try
    End Sub

End Class
