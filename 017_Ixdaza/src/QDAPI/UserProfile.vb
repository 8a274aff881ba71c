' Holds one user profile of an estimate, with its name, encrypted password, feature flags and
' rights per tab, sheet and column, and moves it between memory and the estimate's SQLite tables.
' The constructor can call LoadFromEstimate, which fills the feature flags from a single
' "#RIGHTS#" row and the per-level Profile structures from the other rows. Store writes the same
' shape back after deleting the profile's old rights rows. All level rights share one
' case-insensitive dictionary, written through Keep and read through Lookup, so a level with no
' entry reports every right granted. The Get*Profile methods and ProfileInfo treat the Admin
' profile as unrestricted without reading the dictionary or the flags.
Imports System.Data.SQLite
Imports SpreadsheetGear

Namespace QDAPI

    ''' <summary>
    ''' A user profile of an estimate: its name and password (table UserProfileNames) and its rights
    ''' (table UserProfileCols): rights on tabs, sheets and columns (visible, editable, formatting,
    ''' rows), and the features the profile may use. "Admin" may do everything. What a profile has
    ''' no row for is allowed.
    ''' </summary>
    Public Class UserProfile

        ''' <summary>The rights on a tab, a sheet or a column.</summary>
        Public Structure Profile
            ''' <summary>
            ''' These fields identify the tab, sheet or column. A Profile from Lookup or stored by
            ''' Keep carries the whole level key in TabID and has empty sheet identifiers, so after
            ''' a lookup these fields do not hold the caller's values.
            ''' </summary>
            Public TabID As String
            Public SheetID1 As String
            Public SheetID2 As String
            Public SheetID3 As String
            Public ColumnID1 As String
            Public ColumnID2 As String
            Public ColumnID3 As String
            ''' <summary>
            ''' The four rights are packed into bits by Rights and unpacked by SetRights, which is
            ''' how they are stored in the database.
            ''' </summary>
            Public Property Visible As Boolean
            Public Property Editable As Boolean
            Public Property Formatting As Boolean
            Public Property RowHandling As Boolean

            ''' <summary>Every right granted (the profile of the administrator, or of what no profile restricts).</summary>
            Public Sub SetDefault()
                Visible = True
                Editable = True
                Formatting = True
                RowHandling = True
            End Sub

            ''' <summary>The document (workbook, Word document) may be edited: the same right as Editable.</summary>
            Public Property EditAllowed As Boolean
                Get
                    Return Editable
                End Get
                Set(value As Boolean)
                    Editable = value
                End Set
            End Property

            ''' <summary>Rows may be added and deleted (the same right as RowHandling).</summary>
            Public Property RowsAllowed As Boolean
                Get
                    Return RowHandling
                End Get
                Set(value As Boolean)
                    RowHandling = value
                End Set
            End Property

            ''' <summary>
            ''' Alias of SheetID1 only; SheetID2 and SheetID3 have no alias.
            ''' </summary>
            Public Property SheetID As String
                Get
                    Return SheetID1
                End Get
                Set(value As String)
                    SheetID1 = value
                End Set
            End Property

            ''' <summary>
            ''' Alias of ColumnID1 only.
            ''' </summary>
            Public Property ColumnID As String
                Get
                    Return ColumnID1
                End Get
                Set(value As String)
                    ColumnID1 = value
                End Set
            End Property

            Friend Function Rights() As Integer
                ' Visible is bit 1, Editable 2, Formatting 4 and RowHandling 8, so Visible plus
                ' Formatting gives 1 Or 4 = 5. Store writes this number to the Rights column.
                Return If(Visible, 1, 0) Or If(Editable, 2, 0) Or If(Formatting, 4, 0) Or If(RowHandling, 8, 0)
            End Function

            Friend Sub SetRights(value As Integer)
                ' Each bit is tested on its own and higher bits are ignored; 5 sets Visible and
                ' Formatting and clears Editable and RowHandling.
                Visible = (value And 1) <> 0
                Editable = (value And 2) <> 0
                Formatting = (value And 4) <> 0
                RowHandling = (value And 8) <> 0
            End Sub

            Public Function Clone() As Profile
                ' Profile is a structure, so returning Me hands back an independent copy of all
                ' its fields.
                Return Me
            End Function

            ''' <summary>A profile of the given level with every right granted.</summary>
            Friend Shared Function Granted(p As Profile) As Profile
                ' p is passed by value, so the caller's structure keeps its own rights.
                p.SetDefault()
                Return p
            End Function
        End Structure

        Public Property ProfileID As String = "Admin"
        Public Property FullName As String = ""
        Public Property Password As String = ""
        Public Property NTGroup As String = ""
        Public Property StorePassWord As Boolean
        ''' <summary>The password given when the profile was selected (kept to reopen the estimate with it).</summary>
        Public ReadOnly Property StoreThisPassword As String = ""

        ' Features of the program the profile may use.
        Public Property PageSettings As Boolean = True
        Public Property Curves As Boolean = True
        Public Property CreateAndEditCashCurves As Boolean = True
        Public Property TechDoc As Boolean = True
        Public Property TechDocEditing As Boolean = True
        Public Property ProjectData As Boolean = True
        Public Property Breakdown As Boolean = True
        Public Property Links As Boolean = True
        Public Property Model As Boolean = True
        Public Property Numbering As Boolean = True
        Public Property Prefix As Boolean = True
        Public Property Scenarios As Boolean = True
        Public Property Sharing As Boolean = True
        Public Property Versions As Boolean = True
        Public Property GlobalVars As Boolean = True
        Public Property ForcedSellingWBS As Boolean = True
        Public Property ForcedSellingMinutes As Boolean = True
        Public Property Permissions As Boolean = True
        Public Property SetAsOption As Boolean = True
        Public Property SetByTotal As Boolean = True
        Public Property TruePlanning As Boolean = True
        Public Property RunMacros As Boolean = True
        Public Property EditMacros As Boolean = True
        Public Property RunRequests As Boolean = True
        Public Property EditRequests As Boolean = True
        Public Property EditEvents As Boolean = True
        Public Property ExcelMacros As Boolean = True
        Public Property BuiltInFunctions As Boolean = True
        Public Property ExportOverhead As Boolean = True
        Public Property Roundings As Boolean = True
        Public Property DbaseSettings As Boolean = True
        Public Property DisplayOptions As Boolean = True
        Public Property EditingOptions As Boolean = True
        Public Property VAT As Boolean = True
        Public Property ImportOverheadSheets As Boolean = True
        Public Property EditAnalyticalReportsAndDataSources As Boolean = True

        ''' <summary>
        ''' The estimate whose connection Command uses; loading and storing both need it.
        ''' </summary>
        Private ReadOnly _Estimate As Estimate
        ''' <summary>
        ''' Keys are a level key followed by "|||" (see Keep), compared without case, so tabs "o"
        ''' and "O" share one entry.
        ''' </summary>
        Private ReadOnly _Rights As New Dictionary(Of String, Profile)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>The profile of an estimate; with Load, its name, password and rights are read from the estimate.</summary>
        Public Sub New(ByVal ProfileID As String, ByVal Estimate As Estimate, ByVal Load As Boolean, Optional ByVal Password As String = "")
            ' A Nothing id becomes "", which Admin does not match.
            Me.ProfileID = If(ProfileID, "")
            _Estimate = Estimate
            StoreThisPassword = If(Password, "")
            ' Without loading, every feature stays True and no level has an entry, so the profile
            ' allows everything.
            If Load AndAlso Estimate IsNot Nothing Then LoadFromEstimate()
        End Sub

        Public ReadOnly Property Admin As Boolean
            Get
                Return ProfileID.Equals("Admin", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        ''' <summary>
        ''' Each name must match a Boolean property of this class exactly, because Feature,
        ''' LoadFromEstimate and Store find the properties by these strings through reflection. This
        ''' order is also the order of the text Store writes.
        ''' </summary>
        Private Shared ReadOnly FeatureNames As String() = {
            "PageSettings", "Curves", "CreateAndEditCashCurves", "TechDoc", "TechDocEditing", "ProjectData", "Breakdown", "Links", "Model",
            "Numbering", "Prefix", "Scenarios", "Sharing", "Versions", "GlobalVars", "ForcedSellingWBS", "ForcedSellingMinutes", "Permissions",
            "SetAsOption", "SetByTotal", "TruePlanning", "RunMacros", "EditMacros", "RunRequests", "EditRequests", "EditEvents", "ExcelMacros",
            "BuiltInFunctions", "ExportOverhead", "Roundings", "DbaseSettings", "DisplayOptions", "EditingOptions", "VAT", "ImportOverheadSheets",
            "EditAnalyticalReportsAndDataSources"}

        Private Function Feature(name As String) As Boolean
            ' GetProperty returns Nothing for a name with no matching property, so such a name
            ' would throw here.
            Return CBool(GetType(UserProfile).GetProperty(name).GetValue(Me))
        End Function

        ''' <summary>The features the profile may not use (the main window disables their controls).</summary>
        Public ReadOnly Property ProfileInfo As List(Of String)
            Get
                If Admin Then Return New List(Of String)
                ' Lists every feature currently False, in FeatureNames order; an empty list means
                ' nothing is disabled.
                Return FeatureNames.Where(Function(f) Not Feature(f)).ToList()
            End Get
        End Property

        Private Function Command(sql As String) As SQLiteCommand
            ' The command runs on the estimate's own connection; callers dispose the command but
            ' not the connection.
            Return New SQLiteCommand(sql, _Estimate.EstimateConnection)
        End Function

        Private Sub LoadFromEstimate()
            ' If no row matches, the name, password, group and StorePassWord keep their current
            ' values.
            Using cmd = Command("SELECT FullName, Password, NTGroup, StorePassword FROM UserProfileNames WHERE ProfileID = @id")
                cmd.Parameters.AddWithValue("@id", ProfileID)
                Using r = cmd.ExecuteReader()
                    If r.Read() Then
                        FullName = CStr(r("FullName"))
                        ' The column holds the encrypted form that Store writes with EncryptData.
                        Password = LorsaTro.Common.Crypto.DecryptData(CStr(r("Password")))
                        NTGroup = CStr(r("NTGroup"))
                        StorePassWord = CLng(r("StorePassword")) <> 0
                    End If
                End Using
            End Using
            ' This table holds both kinds of row: one "#RIGHTS#" row with the feature flags as
            ' text, and one row per tab, sheet or column level.
            Using cmd = Command("SELECT TabID, SheetID1, SheetID2, SheetID3, Rights, RightsText FROM UserProfileCols WHERE ProfileID = @id")
                cmd.Parameters.AddWithValue("@id", ProfileID)
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        Dim key As String = CStr(r("TabID"))
                        If key = "#RIGHTS#" Then
                            ' RightsText looks like "Curves=1;VAT=0". Items without exactly one
                            ' "=" or with a name outside FeatureNames are skipped, any value but
                            ' "1" clears the feature, and features not listed keep their current
                            ' value.
                            For Each item In CStr(r("RightsText")).Split(";"c)
                                Dim kv = item.Split("="c)
                                If kv.Length = 2 AndAlso FeatureNames.Contains(kv(0)) Then GetType(UserProfile).GetProperty(kv(0)).SetValue(Me, kv(1) = "1")
                            Next
                        Else
                            Dim p As New Profile With {.TabID = key, .SheetID1 = CStr(r("SheetID1")), .SheetID2 = CStr(r("SheetID2")), .SheetID3 = CStr(r("SheetID3"))}
                            p.SetRights(CInt(r("Rights")))
                            ' This rebuilds the key Keep used. Keep stores the level key in TabID
                            ' with empty sheet ids, so "S:O|Sheet|USER" comes back as
                            ' "S:O|Sheet|USER|||". A later row with the same key replaces an
                            ' earlier one.
                            _Rights(key & "|" & p.SheetID1 & "|" & p.SheetID2 & "|" & p.SheetID3) = p
                        End If
                    End While
                End Using
            End Using
        End Sub

        ''' <summary>Writes the name, password and rights of the profile into the estimate.</summary>
        Public Sub Store()
            ' The password is encrypted before writing, the inverse of the decryption in
            ' LoadFromEstimate.
            Using cmd = Command("INSERT OR REPLACE INTO UserProfileNames (ProfileID, FullName, Password, NTGroup, StorePassword) VALUES (@id, @name, @pwd, @group, @store)")
                cmd.Parameters.AddWithValue("@id", ProfileID)
                cmd.Parameters.AddWithValue("@name", If(FullName, ""))
                cmd.Parameters.AddWithValue("@pwd", LorsaTro.Common.Crypto.EncryptData(If(Password, "")))
                cmd.Parameters.AddWithValue("@group", If(NTGroup, ""))
                cmd.Parameters.AddWithValue("@store", If(StorePassWord, 1, 0))
                cmd.ExecuteNonQuery()
            End Using
            ' All rights rows of the profile are removed first, so levels no longer in _Rights do
            ' not survive and the inserts below do not add to old rows.
            Using cmd = Command("DELETE FROM UserProfileCols WHERE ProfileID = @id")
                cmd.Parameters.AddWithValue("@id", ProfileID)
                cmd.ExecuteNonQuery()
            End Using
            Using cmd = Command("INSERT INTO UserProfileCols (ProfileID, TabID, SheetID1, SheetID2, SheetID3, Rights, RightsText) VALUES (@id, @tab, @s1, @s2, @s3, @rights, @text)")
                Dim rows As New List(Of Object())
                ' The feature row comes first, with Rights 0. Every feature is written as 1 or 0,
                ' so a reload restores the whole set.
                rows.Add(New Object() {"#RIGHTS#", "", "", "", 0, String.Join(";", FeatureNames.Select(Function(f) f & "=" & If(Feature(f), "1", "0")))})
                For Each p In _Rights.Values
                    ' Level rows carry the packed rights and an empty RightsText.
                    rows.Add(New Object() {p.TabID, p.SheetID1, p.SheetID2, p.SheetID3, p.Rights(), ""})
                Next
                For Each row In rows
                    ' One command is reused for all rows, so its parameters are cleared before
                    ' each row is bound.
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@id", ProfileID)
                    cmd.Parameters.AddWithValue("@tab", row(0))
                    cmd.Parameters.AddWithValue("@s1", row(1))
                    cmd.Parameters.AddWithValue("@s2", row(2))
                    cmd.Parameters.AddWithValue("@s3", row(3))
                    cmd.Parameters.AddWithValue("@rights", row(4))
                    cmd.Parameters.AddWithValue("@text", row(5))
                    cmd.ExecuteNonQuery()
                Next
            End Using
        End Sub

        Public Function Clone() As UserProfile
            ' After MemberwiseClone both objects would share one _Rights dictionary; they still
            ' share the estimate.
            Dim c = CType(MemberwiseClone(), UserProfile)
            ' _Rights is ReadOnly, so the clone gets its new dictionary through reflection instead
            ' of assignment.
            Dim rightsCopy = GetType(UserProfile).GetField("_Rights", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Dim copy As New Dictionary(Of String, Profile)(StringComparer.OrdinalIgnoreCase)
            For Each kvp In _Rights
                ' The values are structures, so the copied entries are independent of the
                ' original's.
                copy(kvp.Key) = kvp.Value.Clone()
            Next
            rightsCopy.SetValue(c, copy)
            Return c
        End Function

#Region "Rights on tabs, sheets and columns"

        ' The rights are kept under a key made of the kind of level ("T" tab, "S" sheet, "C" column),
        ' the tab and the non empty identifiers.
        Private Shared Function Key(level As String, tab As String, ParamArray ids() As String) As String
            ' Empty identifiers are dropped. Key("S", "O", "Sheet", "", "USER") gives
            ' "S:O|Sheet|USER", the same key as the ids "Sheet", "USER", "".
            Return level & ":" & tab & "|" & String.Join("|", ids.Where(Function(s) Not String.IsNullOrEmpty(s)))
        End Function

        Private Function Lookup(levelKey As String) As Profile
            Dim p As Profile = Nothing
            ' The caller gets a copy, so changing it alters nothing until it is passed to a Set
            ' method.
            If _Rights.TryGetValue(levelKey & "|||", p) Then Return p.Clone()
            ' No entry means no restriction: all four rights are True, and TabID holds the level
            ' key.
            Return Profile.Granted(New Profile With {.TabID = levelKey})
        End Function

        Private Sub Keep(levelKey As String, p As Profile)
            Dim stored = p.Clone()
            ' The caller's identifiers are replaced by the level key and empty sheet ids, which is
            ' exactly the key LoadFromEstimate rebuilds from TabID and the three sheet ids.
            stored.TabID = levelKey
            stored.SheetID1 = "" : stored.SheetID2 = "" : stored.SheetID3 = ""
            _Rights(levelKey & "|||") = stored
        End Sub

        ''' <summary>The rights on a tab ("M" minutes, "B" WBS, "O" overheads, "N" nomenclatures, "R" reports...).</summary>
        Public Function GetTabProfile(ByVal TabID As String, Optional ByVal ForEditing As Boolean = False) As Profile
            ' Admin gets every right with the caller's tab id, without reading the dictionary.
            If Admin Then Return Profile.Granted(New Profile With {.TabID = TabID})
            Return Lookup(Key("T", TabID))
        End Function

        ''' <summary>Whether the tab is shown to this profile.</summary>
        Public Function TabVisible(ByVal TabID As String) As Boolean
            ' True when the tab has no entry or its entry has Visible set.
            Return GetTabProfile(TabID).Visible
        End Function

        ''' <summary>The rights on a sheet of a tab, by its identifiers.</summary>
        Public Function GetSheetProfile(ByVal TabID As String, ByVal SheetID1 As String, ByVal SheetID2 As String, ByVal SheetID3 As String, ByVal ForEditing As Boolean) As Profile
            If Admin Then Return Profile.Granted(New Profile With {.TabID = TabID, .SheetID1 = SheetID1, .SheetID2 = SheetID2, .SheetID3 = SheetID3})
            Return Lookup(Key("S", TabID, SheetID1, SheetID2, SheetID3))
        End Function

        ''' <summary>The rights on a sheet of the overheads: user sheets by name, native sheets by their IV2/IV4/IV3 identifiers.</summary>
        Public Function GetSheetProfile(ByVal Sheet As IWorksheet, ByVal ForEditing As Boolean) As Profile
            ' User sheets are keyed by name with "USER" in the third place; Key drops the empty
            ' second id, giving "S:O|name|USER".
            If Estimate.IsUserSheet(Sheet) Then Return GetSheetProfile("O", Sheet.Name, "", "USER", ForEditing)
            ' Native sheets are identified by cell texts: IV2 gives the first id, IV4 the second
            ' and IV3 the third.
            Return GetSheetProfile("O", Sheet.Cells("IV2").Text, Sheet.Cells("IV4").Text, Sheet.Cells("IV3").Text, ForEditing)
        End Function

        ''' <summary>The rights on a column: the tab, then the identifiers of the sheet and of the column.</summary>
        Public Function GetColumnProfile(ByVal TabID As String, ByVal ID1 As String, Optional ByVal ID2 As String = "", Optional ByVal ID3 As String = "",
                                         Optional ByVal ColumnID1 As String = "", Optional ByVal ColumnID2 As String = "", Optional ByVal ColumnID3 As String = "") As Profile
            If Admin Then Return Profile.Granted(New Profile With {.TabID = TabID, .ColumnID1 = ID1})
            ' Sheet and column ids form one key, so a column entry is looked up independently and
            ' does not inherit from its tab or sheet entry.
            Return Lookup(Key("C", TabID, ID1, ID2, ID3, ColumnID1, ColumnID2, ColumnID3))
        End Function

        Public Sub SetTabProfile(ByVal Rights As Profile)
            ' Only TabID builds the key; any sheet or column ids in Rights are discarded by Keep.
            Keep(Key("T", Rights.TabID), Rights)
        End Sub

        Public Sub SetSheetProfile(ByVal Rights As Profile)
            ' Only the tab and sheet ids build the key; column ids are ignored.
            Keep(Key("S", Rights.TabID, Rights.SheetID1, Rights.SheetID2, Rights.SheetID3), Rights)
        End Sub

        Public Sub SetColumnProfile(ByVal Rights As Profile)
            ' To match what GetColumnProfile reads, SheetID1 to 3 must hold its ID1 to ID3 and
            ' ColumnID1 to 3 its column ids.
            Keep(Key("C", Rights.TabID, Rights.SheetID1, Rights.SheetID2, Rights.SheetID3, Rights.ColumnID1, Rights.ColumnID2, Rights.ColumnID3), Rights)
        End Sub

#End Region

    End Class

End Namespace
