' Implements the management bridge on a SQLite file. Its ESTIMATES table holds one row per project
' GUID and stored projectver, with 0 as the current row and higher numbers as history snapshots.
' XtendedFieldNames defines fields in groups keyed by BelongsToID, and XtendedFieldValues holds
' free-field values, with ParentGUID carrying the version number as text. Initialize must run
' first because it creates the single Connection; each data method then opens it, works inside one
' transaction and closes it in its Finally block. Helper calls such as GetProjectVersions and
' GetProjectColumns therefore run before the caller opens its own transaction. Timings and errors
' go to an optional log through the shared WriteToLogFile.
Imports System
Imports System.Collections.Generic
Imports System.Data.SQLite
Imports System.IO
Imports System.Globalization

''' <summary>
''' Instances hold no open database handle between calls, because every data method closes the
''' connection on exit. The only state carried from call to call is the connection object, the
''' stored credentials and the field list rebuilt by GetProjectData.
''' </summary>
Public Class DatabaseManagement
    Implements IManagementBridge

    ''' <summary>
    ''' Path of the SQLite database file, set by Initialize and used as the Data Source of the
    ''' connection string.
    ''' </summary>
    Dim filename As String = ""

    ''' <summary>
    ''' Created by Initialize and Nothing until then, so a data method called before Initialize
    ''' fails as soon as it reads Connection.State.
    ''' </summary>
    Public Connection As SQLiteConnection
    ''' <summary>
    ''' Credentials handed to Initialize and kept with the instance; the connection string built
    ''' there carries only the file path and the retry option.
    ''' </summary>
    Dim useUserStoredCredentials As Boolean = False
    Dim login As String = ""
    Dim psw As String = ""

    ''' <summary>
    ''' Group-0 field definitions, replaced at the start of each GetProjectData call and used only
    ''' within that call.
    ''' </summary>
    Dim lstColsTemp As List(Of ColTemp)
    ''' <summary>
    ''' API object passed to MgmtUtility.AddMgmtColumn when GetProjectColumns builds column
    ''' definitions.
    ''' </summary>
    Dim MyAPI As QDAPI.Common
    ''' <summary>
    ''' Only stores the API object; Initialize must still be called before any method that touches
    ''' the database.
    ''' </summary>
    Public Sub New(MyAPI As QDAPI.Common)
        Me.MyAPI = MyAPI
    End Sub

    ''' <summary>
    ''' Appends one line to databaseManagement.log in a subfolder of the user's application-data
    ''' folder. The existence of that file is tested only on the first call in the process; logging
    ''' is switched on only if the file existed then, so creating it later has no effect for the
    ''' rest of the process. The text "INIT" writes a separator line plus the full date and time,
    ''' and any other text is prefixed with the time of day.
    ''' </summary>
    Public Overloads Shared Sub WriteToLogFile(ByVal text As String)
        Dim logFileName = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\QDV\databaseManagement.log"
        If Not CheckLogFile AndAlso File.Exists(logFileName) Then
            Runlogfile = True
        End If
        ' Set on every call, so the existence test above runs once per process for all instances
        ' together.
        CheckLogFile = True
        If Runlogfile Then
            ' Opened in append mode and closed after each line, so entries from separate calls and
            ' instances accumulate in one file.
            Dim objWriter As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(logFileName, True)
            If text = "INIT" Then
                objWriter.WriteLine("------------------------- NEW INIT ---------------------------------")
                objWriter.WriteLine(DateTime.Now.ToLongDateString & DateTime.Now.ToLongTimeString)
            Else
                objWriter.WriteLine(DateTime.Now.ToLongTimeString & " " & text)
            End If
            objWriter.Close()
        End If

    End Sub
    ''' <summary>
    ''' Shared by all instances and starting False: CheckLogFile records that the existence test has
    ''' run, and Runlogfile records whether logging is on.
    ''' </summary>
    Public Shared CheckLogFile As Boolean
    Public Shared Runlogfile As Boolean

    ''' <summary>
    ''' Reports False unconditionally for this implementation.
    ''' </summary>
    Public ReadOnly Property IsProMoPlus As Boolean Implements IManagementBridge.IsProMoPlus
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Stores the database path and credentials and creates a new, still-closed Connection for the
    ''' file. The file is neither opened nor checked here, so a bad path shows up only when a data
    ''' method opens the connection. Writes the INIT marker to the log.
    ''' </summary>
    Sub Initialize(databaseManagement As String, useUserStoredCredentials As Boolean, login As String, psw As String) Implements IManagementBridge.Initialize
        filename = databaseManagement
        Me.useUserStoredCredentials = useUserStoredCredentials
        Me.login = login
        Me.psw = psw
        Connection = New SQLiteConnection()
        ' PrepareRetries=20 is passed through to the System.Data.SQLite provider as its retry
        ' count for preparing statements.
        Connection.ConnectionString = "Data Source=" & filename & ";PrepareRetries=20"
        WriteToLogFile("INIT")
    End Sub



    ''' <summary>
    ''' Builds column definitions through MgmtUtility.AddMgmtColumn for the field rows of one
    ''' XtendedFieldNames group. An empty, Nothing or "projects" argument selects group 0, the
    ''' project's own fields. Any other value, with "projects." removed, is looked up as an
    ''' InternalFieldName in group 0, and its IDToShow becomes the group to list. Example:
    ''' "projects.client" becomes "client"; if that row has IDToShow 4, the rows with BelongsToID 4
    ''' are listed under the link "client". Errors inside the transaction are logged and return an
    ''' empty or partial dictionary. Only errors that occur while opening the connection or the
    ''' transaction are rethrown.
    ''' </summary>
    Function GetProjectColumns(projectTableLinkColumnID As String) As Dictionary(Of String, QDAPI.ColumnDefiner) Implements IManagementBridge.GetProjectColumns
        Dim MyStopwatch = Stopwatch.StartNew()
        Dim MyCols As New Dictionary(Of String, QDAPI.ColumnDefiner)
        Try

            Dim projectTableLinkIDForFreeFields = projectTableLinkColumnID
            Dim belongsToIDForFreeFields As Integer = -1
            ' After this split, projectTableLinkColumnID is used only for the lookup and the
            ' timing line; the default "estimate" appears only in that log line.
            If projectTableLinkColumnID Is Nothing OrElse projectTableLinkColumnID = "" OrElse projectTableLinkColumnID = "projects" Then
                projectTableLinkColumnID = "estimate"
                projectTableLinkIDForFreeFields = "projects"
                belongsToIDForFreeFields = 0
            Else
                projectTableLinkColumnID = projectTableLinkColumnID.Replace("projects.", "")
                projectTableLinkIDForFreeFields = projectTableLinkColumnID
            End If

            ' Opened only if not already open; the Finally block below closes it on every exit, so
            ' the next call always reopens it.
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using transaction = Connection.BeginTransaction()
                Using command = New SQLiteCommand(Connection)
                    Try
                        If belongsToIDForFreeFields = -1 Then
                            ' Compares LOWER(InternalFieldName) with the argument as given, so a
                            ' link name containing capitals finds no row and the result stays
                            ' empty.
                            command.CommandText = "Select IDToShow from XtendedFieldNames where LOWER(InternalFieldName) = @internalFieldName and BelongsToID = '0'"
                            command.Parameters.AddWithValue("@internalFieldName", projectTableLinkColumnID)
                            Dim readerFF = command.ExecuteReader()
                            If readerFF.Read() Then
                                belongsToIDForFreeFields = Convert.ToInt32(readerFF("IDToShow"))
                            End If
                            readerFF.Close()
                            command.Parameters.Clear()
                        End If
                        ' A value of -1 here means the link name was not found in group 0, and no
                        ' columns are produced.
                        If belongsToIDForFreeFields > -1 Then
                            ' Lists every field of the chosen group. EntryAllowed, UseWhat,
                            ' IDToShow and RowID decide each column's entry mode, format, length
                            ' and row id below.
                            command.CommandText = "Select RowID, InternalFieldName, UseWhat, EntryAllowed, IDToShow from XtendedFieldNames where BelongsToID = '" & belongsToIDForFreeFields & "'"
                            Dim reader = command.ExecuteReader()
                            While reader.Read()
                                Dim fieldName = reader("InternalFieldName").ToString()
                                Dim allowed = Convert.ToInt32(reader("EntryAllowed"))
                                ' EntryAllowed 0 gives entry mode 0, and 1 gives 3; any other
                                ' stored value keeps the initial 0.
                                Dim allowEntry As QDAPI.Common.AllowEntryE = 0

                                If allowed = 0 Then
                                    allowEntry = 0
                                ElseIf allowed = 1 Then
                                    allowEntry = 3
                                End If
                                ' lastqdvpath, which AssignProject and UnAssignProject write, is
                                ' always reported with entry mode 0, whatever its EntryAllowed
                                ' says.
                                If fieldName = "lastqdvpath" Then
                                    allowEntry = 0
                                End If
                                If allowEntry <> -1 Then

                                    Dim useWhat = Convert.ToInt32(reader("UseWhat"))
                                    Dim idToShow = Convert.ToInt32(reader("IDToShow"))
                                    Dim coltrail = Convert.ToInt32(reader("RowID"))
                                    Dim fieldFormat As Ixdaza.CommonApi.FieldFormat = 1
                                    Dim length = 10
                                    ' A field with IDToShow 0 gets its format and length from
                                    ' UseWhat: 0 gives 2 and 64, 1, 5 and 7 give 3 and 1000, 2, 3
                                    ' and 4 give 5 and 1000000, and 6 gives 4 and 100. Any other
                                    ' UseWhat keeps format 1 and length 10. A field with IDToShow
                                    ' set points at another field group and gets format 9 with
                                    ' length 10, the format that UpdateProject singles out.
                                    If idToShow = 0 Then
                                        Select Case useWhat
                                            Case 0
                                                fieldFormat = 2
                                                length = 64
                                            Case 1, 7, 5
                                                fieldFormat = 3
                                                length = 1000
                                            Case 2, 3, 4
                                                fieldFormat = 5
                                                length = 1000000
                                            Case 6
                                                fieldFormat = 4
                                                length = 100
                                        End Select
                                    Else
                                        fieldFormat = 9
                                    End If
                                    ' coltrail, the definition's RowID, is passed along as the
                                    ' column's row id; UpdateProject later compares
                                    ' XtendedFieldValues.RowIDInNames with the definitions' RowId.
                                    MgmtUtility.AddMgmtColumn(MyAPI, MyCols, MgmtUtility.GetColumnId(projectTableLinkIDForFreeFields, fieldName), projectTableLinkIDForFreeFields, fieldName, fieldFormat, length, Nothing, allowEntry, coltrail)
                                End If
                            End While
                            reader.Close()
                        End If
                        transaction.Commit()

                    Catch ex As Exception
                        ' A failure inside the transaction is logged and rolled back without
                        ' rethrowing, so the caller receives whatever columns were added before
                        ' it.
                        WriteToLogFile(ex.Message)
                        transaction.Rollback()
                    End Try
                End Using
            End Using
        Catch exSub As Exception
            WriteToLogFile(exSub.Message)
            Throw exSub
        Finally
            If Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
        End Try
        MyStopwatch.Stop()
        WriteToLogFile(MyStopwatch.ElapsedMilliseconds & " for GetProjectColumns of " & projectTableLinkColumnID)
        Return MyCols
    End Function


    ''' <summary>
    ''' Links a project to a file. It deletes every ESTIMATES history row of the project (projectver
    ''' &gt; 0), then stores fileName in lastqdvpath on the rows that remain. Both statements share
    ''' one transaction, so a failure of either leaves the table unchanged; that failure is logged
    ''' and not passed to the caller. Only errors that occur while opening the connection are
    ''' rethrown.
    ''' </summary>
    Sub AssignProject(projectID As Guid, fileName As String) Implements IManagementBridge.AssignProject
        Try
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using transaction = Connection.BeginTransaction()
                Using command = New SQLiteCommand(Connection)
                    Try
                        ' The GUID is inserted through Guid.ToString, the hyphenated lowercase
                        ' form, so stored GUID text must use the same form to match; every query
                        ' in this class builds its GUID filter the same way.
                        command.CommandText = "DELETE FROM ESTIMATES WHERE GUID = '" & projectID.ToString & "' and projectver > 0"
                        command.ExecuteNonQuery()
                        command.CommandText = "UPDATE ESTIMATES SET lastqdvpath = @lastqdvpath WHERE GUID = '" & projectID.ToString & "'"
                        command.Parameters.Clear()
                        ' The path is bound as a parameter, so any characters in fileName are
                        ' stored exactly as given.
                        command.Parameters.Add(New SQLiteParameter("@lastqdvpath", fileName))
                        command.ExecuteNonQuery()

                        transaction.Commit()
                    Catch ex As Exception
                        WriteToLogFile(ex.Message)
                        transaction.Rollback()
                    End Try
                End Using
            End Using
        Catch exSub As Exception
            WriteToLogFile(exSub.Message)
            Throw exSub
        Finally
            If Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Clears lastqdvpath to an empty string on every ESTIMATES row of the project, history rows
    ''' included. Errors inside the transaction are logged and rolled back without reaching the
    ''' caller.
    ''' </summary>
    Sub UnAssignProject(projectID As Guid) Implements IManagementBridge.UnAssignProject
        Try
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using transaction = Connection.BeginTransaction()
                Using command = New SQLiteCommand(Connection)
                    Try
                        command.CommandText = "UPDATE ESTIMATES SET lastqdvpath = '' WHERE GUID = '" & projectID.ToString & "'"
                        command.ExecuteNonQuery()
                        transaction.Commit()
                    Catch ex As Exception
                        WriteToLogFile(ex.Message)
                        transaction.Rollback()
                    End Try
                End Using
            End Using
        Catch exSub As Exception
            WriteToLogFile(exSub.Message)
            Throw exSub
        Finally
            If Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Has nothing to do, because each data method already closes the connection in its own Finally
    ''' block.
    ''' </summary>
    Public Sub CloseConnection() Implements IManagementBridge.CloseConnection
    End Sub

    ''' <summary>
    ''' Reads all project-level fields: the column ids that GetProjectColumns("") returns become the
    ''' field list for the three-argument overload. GetProjectColumns closes the connection before
    ''' the overload reopens it, so the two reads run in separate transactions.
    ''' </summary>
    Public Function GetProjectData(projectID As Guid, projectVersion As Integer) As Dictionary(Of String, Object) Implements IManagementBridge.GetProjectData
        Dim MyStopwatch = Stopwatch.StartNew()
        Dim projValues As New Dictionary(Of String, Object)
        Try
            Dim layers = GetProjectColumns("")
            projValues = GetProjectData(projectID, projectVersion, layers.Keys.ToList)
        Catch exSub As Exception
            WriteToLogFile(exSub.Message)
            Throw exSub
        Finally
            If Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
        End Try
        MyStopwatch.Stop()
        WriteToLogFile(MyStopwatch.ElapsedMilliseconds & " for GetProjectData of " & projectID.ToString & " v: " & projectVersion)
        Return projValues
    End Function


    ''' <summary>
    ''' Returns a value for each requested field id from the stored projectver equal to
    ''' projectVersion; -1 is read as 0, the current row. Group-0 definitions sort the requested ids
    ''' into three kinds: plain ESTIMATES columns, free fields stored in XtendedFieldValues, and
    ''' linked fields. For a linked field, the ESTIMATES column DatabaseRowN holds the GUID of a row
    ''' in another field group. Every requested id ends up as a key, with "" where nothing was
    ''' found, unless an error inside the transaction stops the run. Such errors are logged, and the
    ''' partial dictionary is returned.
    ''' </summary>
    Public Function GetProjectData(projectID As Guid, projectVersion As Integer, fields As List(Of String)) As Dictionary(Of String, Object) Implements IManagementBridge.GetProjectData
        Dim MyStopwatch = Stopwatch.StartNew()
        Dim projValues As New Dictionary(Of String, Object)

        Try
            If projectVersion = -1 Then
                projectVersion = 0
            End If

            Dim realVersion = -1

            ' projectver is reported in the numbering of GetProjectVersions, not as stored.
            ' Example: stored versions 0, 1 and 3 give the list 0, 2, 3. Asking for 0, the current
            ' row, reports 3, and asking for stored 3 reports 2. If projectVersion-1 is not in the
            ' list, realVersion stays -1 and the stored number is reported. A project with no rows
            ' makes GetProjectVersions throw, and the outer Catch rethrows that.
            If fields.Contains("projects.projectver") Then
                Dim versions = GetProjectVersions(projectID)
                If projectVersion = 0 Then
                    realVersion = versions.Last
                Else
                    If versions.IndexOf(projectVersion - 1) > -1 Then
                        realVersion = projectVersion - 1
                    End If
                End If
            End If
            ' Timing lines are tagged 1 to 6 plus named stages, so the log shows which part of a
            ' call took the time.
            MyStopwatch.Stop()
            WriteToLogFile(MyStopwatch.ElapsedMilliseconds & " for GetProjectData of " & projectID.ToString & " 1")
            MyStopwatch.Reset()
            MyStopwatch.Start()

            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using transaction = Connection.BeginTransaction()
                Using command = New SQLiteCommand(Connection)
                    Try
                        ' All group-0 definitions are loaded, not only the requested ones;
                        ' matching against the requested ids happens in memory below.
                        command.CommandText = "SELECT * FROM XTendedFieldNames WHERE BelongsTOID = 0"


                        Dim reader = command.ExecuteReader()
                        lstColsTemp = New List(Of ColTemp)

                        MyStopwatch.Stop()
                        WriteToLogFile(MyStopwatch.ElapsedMilliseconds & " for GetProjectData of " & projectID.ToString & " 2")
                        MyStopwatch.Reset()
                        MyStopwatch.Start()
                        Try
                            While reader.Read()
                                Dim fieldName = reader("InternalFieldName").ToString()
                                Dim idToShow = Convert.ToInt32(reader("IDToShow"))
                                Dim isFreeField = Convert.ToInt32(reader("IsFreeField"))
                                Dim coltrail = Convert.ToInt32(reader("RowID"))
                                Dim useWhat = Convert.ToInt32(reader("useWhat"))
                                Dim colTemp As New ColTemp()
                                colTemp.Name = fieldName
                                colTemp.IDToShow = idToShow
                                colTemp.IsFree = isFreeField <> 0
                                colTemp.RowId = coltrail
                                colTemp.UseWhat = useWhat
                                ' ProjectName is the lowercase "projects." key under which plain
                                ' free fields and linked-row GUIDs are returned.
                                colTemp.ProjectName = "projects." & fieldName.ToLower()
                                lstColsTemp.Add(colTemp)
                            End While
                            reader.Close()
                        Catch ex As Exception
                            WriteToLogFile(ex.Message)
                            WriteToLogFile("ERRORED1")
                            Throw ex
                        End Try
                        MyStopwatch.Stop()
                        WriteToLogFile(MyStopwatch.ElapsedMilliseconds & " for GetProjectData of " & projectID.ToString & " 3")
                        MyStopwatch.Reset()
                        MyStopwatch.Start()

                        Dim lstFFs As New List(Of ColTemp)
                        Dim lstIDs As New List(Of ColTemp)
                        Dim lstNR As New List(Of ColTemp)
                        Dim estProjColString As String = ""
                        ' Each definition is matched first against requested ids that start with
                        ' "projects." and end in "." plus the lowercase name. Only if none match
                        ' is it checked against ids outside "projects." that begin with the name,
                        ' such as "client.address" for a linked field named client. A free field
                        ' with IDToShow 0 goes to lstFFs. A free field with IDToShow set goes once
                        ' to lstIDs and adds its DatabaseRowN column to the select list. A
                        ' non-free field adds its own column name.
                        For Each cT In lstColsTemp
                            Dim name = cT.Name.ToLower()
                            Dim matchingFields = fields.Where(Function(f) f.StartsWith("projects.") AndAlso f.EndsWith("." & name))
                            If matchingFields.Count = 0 Then
                                matchingFields = fields.Where(Function(f) Not f.StartsWith("projects.") AndAlso f.StartsWith(name))
                            End If
                            If matchingFields.Count > 0 Then
                                For Each field In matchingFields
                                    If cT.IsFree AndAlso cT.IDToShow = 0 Then
                                        lstFFs.Add(cT)
                                    Else
                                        If cT.IsFree Then
                                            If Not lstIDs.Contains(cT) Then lstIDs.Add(cT)
                                            ' The DatabaseRowN column is requested only once per
                                            ' IDToShow. Its value, the linked row's GUID, is
                                            ' needed both for "projects.<name>" and for sub-fields
                                            ' such as "<name>.<subfield>".
                                            If field.Contains("projects") OrElse field.Contains(name & ".") Then
                                                Dim fieldToAdd = "DatabaseRow" & cT.IDToShow
                                                If Not estProjColString.Contains(fieldToAdd) Then
                                                    If estProjColString = "" Then
                                                        estProjColString = fieldToAdd
                                                    Else
                                                        estProjColString &= ", " & fieldToAdd
                                                    End If
                                                End If
                                                ' Sub-field ids are collected in XtendedFieldName
                                                ' separated by ';', for example
                                                ' "client.address;client.city"; the lstIDs pass
                                                ' below resolves them in the linked group.
                                                If field.Contains(name & ".") Then
                                                    If cT.XtendedFieldName = "" Then
                                                        cT.XtendedFieldName = field
                                                    Else
                                                        cT.XtendedFieldName &= ";" & field
                                                    End If
                                                End If
                                            End If
                                        Else
                                            ' A non-free field adds its column only for
                                            ' "projects." ids, and its value then comes straight
                                            ' from the ESTIMATES row read below.
                                            lstNR.Add(cT)
                                            If field.Contains("projects") Then
                                                Dim fieldToAdd = field.Replace("projects.", "")
                                                If estProjColString = "" Then
                                                    estProjColString = fieldToAdd
                                                Else
                                                    estProjColString &= ", " & fieldToAdd
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                        MyStopwatch.Stop()
                        WriteToLogFile(MyStopwatch.ElapsedMilliseconds & " for GetProjectData of " & projectID.ToString & " 4")
                        MyStopwatch.Reset()
                        MyStopwatch.Start()
                        ' projectver joins the select list whenever it is requested, so its value
                        ' can be replaced by realVersion when the row is read.
                        If fields.Contains("projects.projectver") Then
                            Dim fieldToAdd = "projectver"
                            If estProjColString = "" Then
                                estProjColString = fieldToAdd
                            Else
                                estProjColString &= ", " & fieldToAdd
                            End If
                        End If
                        If estProjColString <> "" Then
                            ' Reads the single ESTIMATES row at the stored version; the select
                            ' list holds only the DatabaseRowN, plain and projectver columns
                            ' gathered above.
                            command.CommandText = "SELECT " & estProjColString & " FROM ESTIMATES WHERE GUID = '" & projectID.ToString & "' and projectver = " & projectVersion & ""
                            reader = command.ExecuteReader()
                            Try
                                If reader.Read() Then
                                    For colIndex = 0 To reader.FieldCount - 1
                                        Dim colName = reader.GetName(colIndex)
                                        Dim val = reader.GetValue(colIndex)
                                        ' A DatabaseRowN value is the GUID of the linked row. It
                                        ' is copied as text to every lstIDs entry with that
                                        ' IDToShow, and a NULL column becomes "" through
                                        ' DBNull.ToString.
                                        If colName.Contains("DatabaseRow") Then
                                            If val IsNot Nothing Then
                                                Dim colTemps = lstIDs.Where(Function(idt) (colName = ("DatabaseRow" & idt.IDToShow.ToString())))
                                                If colTemps.Count > 0 Then
                                                    For Each colTemp In colTemps
                                                        colTemp.GUID = val.ToString()
                                                    Next
                                                End If
                                            End If

                                        Else
                                            ' These two ESTIMATES columns hold Julian-day numbers.
                                            ' A positive Double is converted with
                                            ' DateTimeFromJulianDay, and a result in 1900 or
                                            ' earlier is returned as Date.MinValue. Zero,
                                            ' negative, NULL and non-Double values are not added
                                            ' here; if requested under the same key, they get ""
                                            ' at the end.
                                            If colName = "BoundDateTime" OrElse colName = "PostponedDateTime" Then

                                                If TypeOf val Is Double AndAlso val > 0 Then
                                                    Try

                                                        Dim dt = QDAPI.Common.DateTimeFromJulianDay(val, 0)
                                                        If dt.Year > 1900 Then
                                                            projValues.Add("projects." & colName.ToLower(), dt)
                                                        Else
                                                            projValues.Add("projects." & colName.ToLower(), Date.MinValue)
                                                        End If
                                                    Catch ex As Exception
                                                        WriteToLogFile(ex.Message)
                                                    End Try
                                                End If
                                            Else
                                                If String.Equals(colName, "projectver", StringComparison.OrdinalIgnoreCase) AndAlso realVersion > -1 Then
                                                    val = realVersion
                                                End If
                                                ' The key is "projects." plus the lowercase column
                                                ' name, so it matches a requested id only when that
                                                ' id is lowercase too; otherwise the final fill adds
                                                ' the requested id with "".
                                                If TypeOf val Is Double Then val = Convert.ToDouble(val, CultureInfo.InvariantCulture.NumberFormat)
                                                projValues.Add("projects." & colName.ToLower(), val)
                                            End If

                                        End If
                                    Next

                                Else
                                    ' A missing row for this GUID and version raises
                                    ' ProjectVersionNotExistException, which the Catch just below
                                    ' logs together with ERRORED2. The method then continues with
                                    ' free and linked fields and returns their values and
                                    ' defaults.
                                    WriteToLogFile("ProjectVersionNotExistException")
                                    Throw New ProjectVersionNotExistException(projectID, projectVersion)
                                End If
                                reader.Close()
                            Catch ex As Exception
                                reader.Close()
                                WriteToLogFile(ex.Message)
                                WriteToLogFile("ERRORED2")
                            End Try
                        End If
                        MyStopwatch.Stop()
                        WriteToLogFile(MyStopwatch.ElapsedMilliseconds & " for GetProjectData of " & projectID.ToString & " 5")
                        MyStopwatch.Reset()
                        MyStopwatch.Start()

                        WriteToLogFile("COUNT lstFFs " & lstFFs.Count)
                        WriteToLogFile("COUNT lstIDs " & lstIDs.Count)
                        ' Free fields of the project itself are read with one query each, from
                        ' XtendedFieldValues by RowIDInNames and by ParentGUID, the version number
                        ' as text; cTffs.Field names the column to read. UseWhat 6 values are
                        ' Julian-day numbers, converted like the dates above. When no row is
                        ' stored, UseWhat 1 defaults to "", 0 to 0 and 6 to Date.MinValue, and any
                        ' other kind is left for the final "" fill.
                        If lstFFs.Count > 0 OrElse lstIDs.Count > 0 Then
                            If lstFFs.Count > 0 Then
                                For Each cTffs In lstFFs
                                    command.CommandText = "SELECT " & cTffs.Field & " FROM XtendedFieldValues WHERE GUID = '" & projectID.ToString & "' and RowIDInNames = " & cTffs.RowId & " and ParentGUID = '" & projectVersion & "'"
                                    reader = command.ExecuteReader()
                                    If reader.Read() Then
                                        Dim vala = reader(cTffs.Field)
                                        If cTffs.UseWhat = 6 Then
                                            If TypeOf (vala) Is Double AndAlso vala > 0 Then
                                                Try
                                                    vala = QDAPI.Common.DateTimeFromJulianDay(vala, 0)
                                                    If vala.Year <= 1900 Then vala = Date.MinValue
                                                    projValues.Add(cTffs.ProjectName, vala)
                                                Catch ex As Exception
                                                    WriteToLogFile(ex.Message)
                                                End Try
                                            End If
                                        Else
                                            projValues.Add(cTffs.ProjectName, vala)
                                        End If
                                    Else
                                        If cTffs.UseWhat = 1 Then
                                            projValues.Add(cTffs.ProjectName, "")
                                        ElseIf cTffs.UseWhat = 0 Then
                                            projValues.Add(cTffs.ProjectName, 0)
                                        ElseIf cTffs.UseWhat = 6 Then
                                            projValues.Add(cTffs.ProjectName, Date.MinValue)
                                        End If
                                    End If
                                    reader.Close()

                                Next
                            End If
                            MyStopwatch.Stop()
                            WriteToLogFile(MyStopwatch.ElapsedMilliseconds & " for GetProjectData of " & projectID.ToString & " AFTER FREE FIELDS")
                            MyStopwatch.Reset()
                            MyStopwatch.Start()
                            ' Linked fields are resolved one entry at a time. Without a linked
                            ' GUID, "projects.<name>" maps to Nothing, and each requested
                            ' sub-field gets a default. With a GUID but no sub-fields, the GUID
                            ' itself is returned. With sub-fields, their definitions are looked up
                            ' in the group whose BelongsToID equals IDToShow. Their values are
                            ' then read from the XtendedFieldValues rows whose GUID is the linked
                            ' row's GUID.
                            If lstIDs.Count > 0 Then
                                For Each cT In lstIDs

                                    If cT.GUID = "" Then
                                        If cT.XtendedFieldName = "" Then
                                            projValues.Add(cT.ProjectName, Nothing)
                                        ElseIf cT.XtendedFieldName.Contains(";") Then

                                            For Each w In cT.XtendedFieldName.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
                                                If Not projValues.ContainsKey(w) Then
                                                    projValues.Add(w, "")
                                                End If
                                            Next
                                        ElseIf Not projValues.ContainsKey(cT.XtendedFieldName) Then
                                            ' A single sub-field without a linked row takes its
                                            ' default from the parent's UseWhat: "" for 1 and 0
                                            ' for 0; any other kind is filled with "" at the end.
                                            If (cT.UseWhat = 1) Then
                                                projValues.Add(cT.XtendedFieldName, "")
                                            ElseIf (cT.UseWhat = 0) Then
                                                projValues.Add(cT.XtendedFieldName, 0)
                                            End If
                                        End If
                                    ElseIf cT.XtendedFieldName = "" Then
                                        ' History versions return the GUID as text, and version 0
                                        ' returns a Guid. New Guid throws if the stored text is
                                        ' not a GUID, which ends the read at the Catch of the
                                        ' transaction.
                                        If projectVersion > 0 Then
                                            projValues.Add(cT.ProjectName, cT.GUID)
                                        Else
                                            projValues.Add(cT.ProjectName, New Guid(cT.GUID))
                                        End If
                                    Else

                                        ' Removes the "<name>." prefix, so
                                        ' "client.address;client.city" becomes "address;city". The
                                        ' pieces are then compared with LOWER(InternalFieldName)
                                        ' through the parameters @w0, @w1 and so on.
                                        Dim xtended = cT.XtendedFieldName.Replace(cT.Name.ToLower() & ".", "")
                                        Dim readerTl As SQLiteDataReader
                                        Dim tempDic As New Dictionary(Of String, ColTemp)
                                        If xtended.Contains(";") Then
                                            Dim tempString = "("
                                            Dim wIndex = 0
                                            For Each w In xtended.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
                                                Dim parName = "@w" & wIndex
                                                If tempString = "(" Then
                                                    tempString &= "LOWER(InternalFieldName) = " & parName
                                                Else
                                                    tempString &= " OR LOWER(InternalFieldName) = " & parName
                                                End If
                                                command.Parameters.AddWithValue(parName, w)
                                                wIndex += 1
                                            Next
                                            tempString &= ")"
                                            command.CommandText = "SELECT * FROM XTendedFieldNames WHERE BelongsTOID = " & cT.IDToShow & " and " & tempString
                                        Else
                                            command.CommandText = "SELECT * FROM XTendedFieldNames WHERE BelongsTOID = " & cT.IDToShow & " and LOWER(InternalFieldName) = @xtended"
                                            command.Parameters.AddWithValue("@xtended", xtended)
                                        End If

                                        readerTl = command.ExecuteReader()
                                        While readerTl.Read()
                                            Dim fieldName = readerTl("InternalFieldName").ToString().ToLower()
                                            Dim coltrail = Convert.ToInt32(readerTl("RowID"))
                                            Dim useWhat = Convert.ToInt32(readerTl("useWhat"))
                                            Dim colTemp As New ColTemp()
                                            colTemp.RowId = coltrail
                                            colTemp.UseWhat = useWhat
                                            colTemp.Name = ""
                                            ' tempDic maps each found lowercase sub-field name to
                                            ' its RowID and UseWhat. Two definitions with the same
                                            ' lowercase name in the group make Add throw, which
                                            ' ends the read at the Catch of the transaction.
                                            tempDic.Add(fieldName, colTemp)
                                        End While
                                        readerTl.Close()
                                        ' Parameters are cleared after each query because the same
                                        ' command object is reused for the next statement.
                                        command.Parameters.Clear()
                                        ' Builds an OR list of the found RowIDs. The values query
                                        ' filters only by the linked GUID and these ids, not by
                                        ' ParentGUID, so linked values are the same for every
                                        ' project version.
                                        Dim tempActiveIndexString = "("
                                        For Each tL In tempDic
                                            If tempActiveIndexString = "(" Then
                                                tempActiveIndexString &= "RowIDInNames = " & tL.Value.RowId
                                            Else
                                                tempActiveIndexString &= " Or RowIDInNames = " & tL.Value.RowId
                                            End If
                                        Next
                                        tempActiveIndexString &= ")"
                                        ' @rowGuid is the linked row's GUID, not the project's
                                        ' GUID.
                                        command.CommandText = "SELECT * FROM XtendedFieldValues WHERE GUID = @rowGuid and " & tempActiveIndexString
                                        command.Parameters.AddWithValue("@rowGuid", cT.GUID.ToString)
                                        readerTl = command.ExecuteReader()
                                        While readerTl.Read()
                                            Dim rowIDInNames = Convert.ToInt32(readerTl("RowIDInNames"))

                                            ' Each value row is mapped back to its sub-field by
                                            ' RowIDInNames. Its value is stored under the first
                                            ' requested id that ends in "<name>.<subfield>": an
                                            ' existing key is overwritten, and otherwise UseWhat 6
                                            ' values are first converted from Julian days as
                                            ' above.
                                            Dim ttextL = tempDic.FirstOrDefault(Function(tl) (tl.Value.RowId = rowIDInNames))
                                            Dim val = readerTl(ttextL.Value.Field)

                                            Dim tobew = fields.FirstOrDefault(Function(f) (f.EndsWith(cT.Name.ToLower() & "." & ttextL.Key)))
                                            If projValues.ContainsKey(tobew) Then
                                                projValues(tobew) = val
                                            Else
                                                If ttextL.Value.UseWhat = 6 Then
                                                    If TypeOf val Is Double AndAlso val > 0 Then
                                                        Try
                                                            val = QDAPI.Common.DateTimeFromJulianDay(val, 0)
                                                            If val.Year <= 1900 Then val = Date.MinValue
                                                            projValues.Add(tobew, val)
                                                        Catch ex As Exception
                                                            WriteToLogFile(ex.Message)
                                                        End Try
                                                    End If
                                                Else
                                                    projValues.Add(tobew, val)
                                                End If
                                            End If
                                        End While
                                        readerTl.Close()
                                        command.Parameters.Clear()

                                        ' Requested sub-fields with no stored value get defaults.
                                        ' With several ids, each gets "". A single id gets "" for
                                        ' UseWhat 1 or 6 and 0 for UseWhat 0, judged by the parent
                                        ' entry's UseWhat.
                                        If cT.XtendedFieldName.Contains(";") Then
                                            For Each w In cT.XtendedFieldName.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
                                                If Not projValues.ContainsKey(w) Then
                                                    projValues.Add(w, "")
                                                End If
                                            Next
                                        ElseIf Not projValues.ContainsKey(cT.XtendedFieldName) Then
                                            If (cT.UseWhat = 1) Then
                                                projValues.Add(cT.XtendedFieldName, "")
                                            ElseIf (cT.UseWhat = 0) Then
                                                projValues.Add(cT.XtendedFieldName, 0)
                                            ElseIf (cT.UseWhat = 6) Then
                                                projValues.Add(cT.XtendedFieldName, "")
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                            MyStopwatch.Stop()
                            WriteToLogFile(MyStopwatch.ElapsedMilliseconds & " for GetProjectData of " & projectID.ToString & " AFTER LSTIDS")
                            MyStopwatch.Reset()
                            MyStopwatch.Start()

                        End If
                        ' Any requested id still missing gets "", so callers can index every id
                        ' they asked for; the keys are the ids exactly as given.
                        For Each field In fields
                            If Not projValues.ContainsKey(field) Then
                                projValues.Add(field, "")
                            End If
                        Next

                        MyStopwatch.Stop()
                        WriteToLogFile(MyStopwatch.ElapsedMilliseconds & " for GetProjectData of " & projectID.ToString & " 6")
                        MyStopwatch.Reset()
                        MyStopwatch.Start()
                        transaction.Commit()
                    Catch ex As Exception
                        ' Errors inside the transaction are logged and rolled back but not
                        ' rethrown. The caller then gets the values collected up to that point,
                        ' without the final "" fill.
                        transaction.Rollback()
                        WriteToLogFile(ex.Message)
                    End Try
                End Using
            End Using


        Catch exSub As Exception
            WriteToLogFile(exSub.Message)
            WriteToLogFile("ERRORED3")
            Throw exSub
        Finally
            If Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
        End Try
        MyStopwatch.Stop()
        WriteToLogFile(MyStopwatch.ElapsedMilliseconds & " for GetProjectData of " & projectID.ToString & " for fields: " & fields.Count)
        Return projValues
    End Function
    ''' <summary>
    ''' Returns the project's versions in the numbering callers use. Stored projectver values are
    ''' read in ascending order, and with a single row the list is returned as stored. With more
    ''' rows, the stored 0 is removed, each history number is lowered by one, and the highest plus
    ''' one is appended for the current row. Example: stored 0, 1, 2, 5 becomes 1, 2, 5, then 0, 1,
    ''' 4, and appending 5 gives 0, 1, 4, 5. Having no rows, including when the query failed and was
    ''' only logged, raises ProjectVersionNotExistException with version -1.
    ''' </summary>
    Public Function GetProjectVersions(projectID As Guid) As List(Of Integer) Implements IManagementBridge.GetProjectVersions

        Dim MyStopwatch = Stopwatch.StartNew()

        Dim returnList As New List(Of Integer)
        Try
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using transaction = Connection.BeginTransaction()
                Using command = New SQLiteCommand(Connection)
                    Try
                        command.CommandText = "SELECT projectver FROM ESTIMATES WHERE GUID = '" & projectID.ToString & "' ORDER BY projectver"
                        Dim reader = command.ExecuteReader()
                        While reader.Read
                            returnList.Add(reader.GetInt32(0))
                        End While
                        reader.Close()
                        transaction.Commit()
                    Catch ex As Exception
                        transaction.Rollback()
                        WriteToLogFile(ex.Message)
                    End Try
                End Using
            End Using


        Catch exSub As Exception
            WriteToLogFile(exSub.Message)
            Throw exSub
        Finally
            If Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
        End Try

        If returnList.Count = 0 Then
            Throw New ProjectVersionNotExistException(projectID, -1)
        End If
        If returnList.Count > 1 Then
            Dim tempReturnList = returnList.ToList()
            ' List.Remove takes the value 0 here, the current row's stored number, not an index.
            tempReturnList.Remove(0)

            For t = 0 To tempReturnList.Count - 1
                Dim tempVal = tempReturnList.ElementAt(t)
                tempReturnList(t) = tempVal - 1
            Next
            ' With history present, the appended last element stands for the current row;
            ' GetProjectData and UpdateProject reach it through versions.Last and Contains.
            tempReturnList.Add(tempReturnList.Max() + 1)
            returnList = tempReturnList.ToList()
        End If


        MyStopwatch.Stop()
        WriteToLogFile(MyStopwatch.ElapsedMilliseconds & " for GetProjectVersions of " & projectID.ToString)
        Return returnList
    End Function


    ''' <summary>
    ''' Each pass deletes the highest stored history projectver of the project. The bounds only fix how
    ''' many versions go: min 2 and max 4 give three passes that remove the three highest stored
    ''' versions, whatever their numbers. The current row 0 is never deleted, so passes beyond
    ''' the available history do nothing.
    ''' </summary>
    Public Sub PurgeProjectHistory(projectID As Guid, minVersionToDelete As Integer, maxVersionToDelete As Integer) Implements IManagementBridge.PurgeProjectHistory
        Dim MyStopwatch = Stopwatch.StartNew()

        Try
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using transaction = Connection.BeginTransaction()
                Using command = New SQLiteCommand(Connection)
                    Try
                        ' A min greater than max gives a count of zero or less, and the loop below
                        ' then makes no pass.
                        Dim versionsToDeleteCount = maxVersionToDelete - minVersionToDelete + 1
                        For version = 0 To versionsToDeleteCount - 1
                            ' The highest history row is looked up again on each pass, since the
                            ' previous pass removed the one found before. When no history is left,
                            ' max() yields NULL, which IsDBNull turns into no deletion.
                            command.CommandText = "SELECT max(projectver) as maxP from Estimates WHERE GUID = '" & projectID.ToString & "' AND projectver > 0"
                            Dim reader = command.ExecuteReader()
                            Dim versionToDelete = -1
                            If reader.Read AndAlso Not IsDBNull(reader("maxP")) Then
                                versionToDelete = Convert.ToInt32(reader("maxP"))
                            End If
                            reader.Close()
                            If versionToDelete > -1 Then
                                command.CommandText = "DELETE FROM Estimates WHERE GUID = '" & projectID.ToString & "' AND projectver = '" & versionToDelete & "'"
                                command.ExecuteNonQuery()
                                ' Free-field values of that version, tagged with ParentGUID equal
                                ' to the version number, are deleted together with the row.
                                command.CommandText = "DELETE FROM XtendedFieldValues WHERE GUID = '" & projectID.ToString & "' AND PARENTGUID = '" & versionToDelete & "'"
                                command.ExecuteNonQuery()
                            End If
                        Next


                        ' All passes share one transaction, so a failure in any pass rolls back
                        ' every deletion; the failure is logged and not rethrown.
                        transaction.Commit()
                    Catch ex As Exception
                        transaction.Rollback()
                        WriteToLogFile(ex.Message)
                    End Try
                End Using
            End Using
        Catch exSub As Exception
            WriteToLogFile(exSub.Message)
            Throw exSub
        Finally
            If Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
        End Try
        MyStopwatch.Stop()
        WriteToLogFile(MyStopwatch.ElapsedMilliseconds & " for PurgeProjectHistory of " & projectID.ToString)
    End Sub

    ''' <summary>
    ''' Writes "projects." values into the current ESTIMATES row and its free-field rows. When
    ''' projectVersion names a version that GetProjectVersions does not list, it first archives the
    ''' current state under that number and then inserts a new current row. Keys without the prefix
    ''' throw ProjectSubDataUpdateNotSupportedException before anything is read. When archiving, the
    ''' caller's values dictionary is extended in place with the other non-format-9 columns, filled
    ''' from the current row. Failures inside the transaction are rolled back and rethrown as
    ''' ProjectUpdateFailedException.
    ''' </summary>
    Public Sub UpdateProject(values As Dictionary(Of String, Object), projectID As Guid, projectVersion As Integer) Implements IManagementBridge.UpdateProject
        Dim MyStopwatch = Stopwatch.StartNew()
        WriteToLogFile("START UpdateProject")
        For Each v In values.Keys
            If Not v.StartsWith("projects.") Then
                Throw New ProjectSubDataUpdateNotSupportedException()
            End If
        Next
        Try
            If projectVersion = -1 Then
                projectVersion = 0
            End If
            Dim createNew As Boolean = False

            ' realVersion becomes 0 whichever branch runs, so the plain update path below always
            ' writes the stored current row 0; projectVersion matters only for archiving.
            Dim realVersion = projectVersion
            If projectVersion > 0 Then
                Dim versions = GetProjectVersions(projectID)
                ' createNew is true when projectVersion is not among the listed versions. Example:
                ' with versions 0, 1, 2, a call for 3 archives the current row as stored version
                ' 3, which the list then shows as 2, with the new current row shown as 3.
                createNew = Not versions.Contains(projectVersion)
                If versions.Last = projectVersion Then
                    realVersion = 0
                Else
                    realVersion = 0
                End If
            End If
            Dim coldefsForCreateNew As New Dictionary(Of String, QDAPI.ColumnDefiner)
            ' Definitions are needed only when archiving. If loading them fails, the error is
            ' logged and the dictionary stays empty, so no missing columns are added.
            Try
                If createNew Then
                    coldefsForCreateNew = GetProjectColumns("")
                End If
            Catch exSub As Exception
                WriteToLogFile(exSub.Message)
                exSub.ToString()

            End Try

            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using transaction = Connection.BeginTransaction()
                Using command = New SQLiteCommand(Connection)
                    Try
                        Dim MyStopwatch1 As Stopwatch
                        If createNew Then
                            Dim FFIDcols As New List(Of String)()
                            ' Format-9 columns are gathered separately. Every other known column
                            ' not supplied is added with Nothing, so that it can be filled from
                            ' the current row.
                            For Each q In coldefsForCreateNew.Values
                                If q.FieldFormat = 9 Then
                                    FFIDcols.Add(q.ColumnId)
                                ElseIf Not values.ContainsKey(q.ColumnId) Then
                                    values.Add(q.ColumnId, Nothing)
                                End If
                            Next
                            ' users holds the entries whose value compares equal to Nothing, the
                            ' ones still to be filled. It is a separate dictionary, so filling
                            ' values below does not change it.
                            Dim users = values.Where(Function(p) p.Value = Nothing).ToDictionary(Function(p) p.Key, Function(p) p.Value)
                            If users.Count > 0 Then
                                Dim MyStopwatch0 = Stopwatch.StartNew()

                                Dim withBasicCols As New Dictionary(Of String, Object)

                                ' Current free-field values (ParentGUID '0') are copied into
                                ' values under their column ids, read from TextValue for format 3
                                ' and from NumericValue otherwise. An entry already in values is
                                ' replaced by the stored value.
                                command.CommandText = "SELECT * FROM XtendedFieldValues WHERE GUID = '" & projectID.ToString & "' AND ParentGUID = '0'"
                                Dim reader = command.ExecuteReader()
                                While reader.Read()
                                    Dim rowIDInNames = Convert.ToInt32(reader("RowIDInNames"))
                                    Dim col = coldefsForCreateNew.Values.FirstOrDefault(Function(val) (val.RowId = rowIDInNames))
                                    If col.RowId > 0 Then
                                        Dim val As Object
                                        If col.FieldFormat = 3 Then
                                            val = reader("TextValue")
                                        Else
                                            val = reader("NumericValue")
                                        End If

                                        If values.ContainsKey(col.ColumnId) Then
                                            values(col.ColumnId) = val
                                        Else
                                            values.Add(col.ColumnId, val)
                                        End If
                                    End If

                                End While
                                reader.Close()
                                MyStopwatch0.Stop()
                                WriteToLogFile(MyStopwatch0.ElapsedMilliseconds & "for UpdateProject PART 1 'create new'")
                                MyStopwatch0.Reset()
                                MyStopwatch0.Start()
                                ' Each still-empty entry then takes the same-named column of the
                                ' current ESTIMATES row. A missing column or other read error is
                                ' logged and ends the copy for that row.
                                command.CommandText = "SELECT * FROM Estimates WHERE GUID = '" & projectID.ToString & "' AND projectver = '0'"

                                reader = command.ExecuteReader()
                                While reader.Read()
                                    Try
                                        For Each user In users
                                            If user.Value Is Nothing Then
                                                Dim colName = user.Key.Replace("projects.", "")
                                                If reader.GetOrdinal(colName) > -1 Then
                                                    Dim val = reader(colName)
                                                    If val IsNot Nothing Then
                                                        values(user.Key) = val
                                                    End If

                                                End If
                                            End If

                                        Next

                                    Catch ex As Exception
                                        WriteToLogFile(ex.Message)
                                    End Try
                                End While
                                reader.Close()
                                MyStopwatch0.Stop()
                                WriteToLogFile(MyStopwatch0.ElapsedMilliseconds & " for UpdateProject PART 2 'create new'")
                            End If
                        End If

                        ' Every "projects." entry becomes a ColTemp whose Field is the bare column
                        ' name. Doubles become invariant-culture strings, so a decimal point
                        ' rather than a comma reaches SQLite.
                        MyStopwatch1 = Stopwatch.StartNew()
                        Dim lstSetValue As New List(Of ColTemp)
                        For Each p In values
                            If p.Key.Contains("projects.") Then
                                Dim col As New ColTemp()
                                col.Field = p.Key.Replace("projects.", "")
                                If p.Value IsNot Nothing AndAlso TypeOf p.Value Is Double Then
                                    Dim dReq = DirectCast(p.Value, Double)
                                    col.Value = dReq.ToString(CultureInfo.InvariantCulture.NumberFormat)
                                Else
                                    col.Value = p.Value
                                End If

                                lstSetValue.Add(col)
                            End If
                        Next
                        MyStopwatch1.Stop()
                        WriteToLogFile(MyStopwatch1.ElapsedMilliseconds & " for UpdateProject delete projects")
                        ' Every key was checked for the "projects." prefix above, so this list is
                        ' empty only when values itself is empty, and then nothing is written.
                        If lstSetValue.Count > 0 Then
                            MyStopwatch1.Reset()
                            MyStopwatch1.Start()
                            ' Group-0 definitions decide where each value goes. IDToShow above 0
                            ' turns the field into its DatabaseRowN column, which holds a linked
                            ' GUID. A free field keeps only its RowID and goes to
                            ' XtendedFieldValues. Other fields, and names without a definition,
                            ' stay ESTIMATES columns. Field is compared with the lowercase
                            ' InternalFieldName, so keys must be lowercase to find their
                            ' definition.
                            command.CommandText = "SELECT * FROM XTendedFieldNames WHERE BelongsTOID = 0"
                            Dim reader = command.ExecuteReader()
                            While reader.Read()
                                Dim fieldName = reader("InternalFieldName")
                                Dim idToShow = reader("IDToShow")
                                Dim coltrail = reader("RowID")
                                Dim useWhat = Convert.ToInt32(reader("useWhat"))
                                Dim isFreeField = Convert.ToInt32(reader("IsFreeField"))
                                Dim col = lstSetValue.FirstOrDefault(Function(clt) (clt.Field = fieldName.ToString.ToLower()))
                                If col IsNot Nothing Then
                                    If Convert.ToInt32(idToShow) > 0 Then
                                        col.Field = "DatabaseRow" & idToShow
                                    ElseIf isFreeField <> 0 Then
                                        col.IsFree = True
                                        col.RowId = Convert.ToInt32(coltrail)
                                        col.Field = ""
                                    End If
                                    col.UseWhat = useWhat
                                End If

                            End While
                            reader.Close()
                            MyStopwatch1.Stop()
                            WriteToLogFile(MyStopwatch1.ElapsedMilliseconds & " for UpdateProject fetch more col info")

                            MyStopwatch1.Reset()
                            MyStopwatch1.Start()
                            Dim actProjString As String = ""
                            Dim actProjStringPar As String = ""
                            ' For ESTIMATES columns, UseWhat 6 dates after 1900 are stored as
                            ' Julian-day text in round-trip format, with '.' as decimal sign;
                            ' earlier dates are left out of the statement. Each column gets the
                            ' parameter @<column>, and Nothing is sent as "".
                            For Each col In lstSetValue
                                Dim validCol = True
                                If Not col.IsFree Then
                                    If col.UseWhat = 6 AndAlso TypeOf (col.Value) Is DateTime Then
                                        If CDate(col.Value).Year > 1900 Then
                                            Dim strdate = QDAPI.Common.JulianDayFromDateTime(CDate(col.Value), 0).ToString("R").Replace(",", ".")
                                            col.Value = strdate
                                        Else
                                            validCol = False
                                        End If
                                    End If
                                    If validCol Then

                                        ' Archiving builds an INSERT column list "(a, b" with the
                                        ' matching "(@a, @b"; updating builds " SET a = @a, b =
                                        ' @b".
                                        If createNew Then
                                            If actProjString = "" Then
                                                actProjString = "(" & col.Field
                                                actProjStringPar = "(@" & col.Field
                                            Else
                                                actProjString &= ", " & col.Field
                                                actProjStringPar &= ", @" & col.Field
                                            End If
                                        Else
                                            If actProjString = "" Then
                                                actProjString = " SET " & col.Field & " = @" & col.Field
                                            Else
                                                actProjString &= ", " & col.Field & " = @" & col.Field
                                            End If
                                        End If

                                        Dim val As Object
                                        If col.Value IsNot Nothing Then
                                            val = col.Value.ToString()
                                        Else

                                            val = ""
                                        End If
                                        command.Parameters.Add(New SQLiteParameter("@" & col.Field, val))

                                    End If
                                End If

                            Next
                            WriteToLogFile(MyStopwatch1.ElapsedMilliseconds & " for UpdateProject create sql string ")

                            MyStopwatch1.Reset()
                            MyStopwatch1.Start()
                            ' The new current row must keep its links. The non-empty DatabaseRow1
                            ' to DatabaseRow20 values of the current row are appended to the
                            ' INSERT, and then GUID and projectver '0' close both lists.
                            If createNew Then
                                command.CommandText = "Select DatabaseRow1, DatabaseRow2, DatabaseRow3, DatabaseRow4, DatabaseRow5, DatabaseRow6, DatabaseRow7, DatabaseRow8, DatabaseRow9, DatabaseRow10 , DatabaseRow11, DatabaseRow12, DatabaseRow13, DatabaseRow14, DatabaseRow15, DatabaseRow16, DatabaseRow17, DatabaseRow18, DatabaseRow19, DatabaseRow20  from Estimates WHERE GUID = '" & projectID.ToString & "' AND projectver = '0'"
                                Dim rowsReader = command.ExecuteReader()
                                While rowsReader.Read()
                                    For nr = 0 To 19
                                        Dim vref = rowsReader.GetValue(nr)
                                        If vref IsNot Nothing AndAlso Not IsDBNull(vref) AndAlso vref.ToString() <> "" Then
                                            Dim name = rowsReader.GetName(nr)
                                            actProjString &= ", " & name
                                            actProjStringPar &= ", @" & name
                                            command.Parameters.Add(New SQLiteParameter("@" & name, vref.ToString()))
                                        End If
                                    Next
                                End While
                                rowsReader.Close()
                                actProjString &= ", GUID, projectver)"
                                actProjStringPar &= ",'" & projectID.ToString & "', '0' )"

                            End If
                            MyStopwatch1.Stop()
                            WriteToLogFile(MyStopwatch1.ElapsedMilliseconds & " for UpdateProject copy free table guids")

                            If actProjString <> "" Then
                                If createNew Then
                                    WriteToLogFile("is Createnew")
                                Else
                                    WriteToLogFile("is not Createnew")
                                End If

                            End If
                            MyStopwatch1.Reset()
                            MyStopwatch1.Start()
                            If actProjString <> "" Then
                                If createNew Then
                                    ' The existing row 0 is renamed to the archive number before
                                    ' the INSERT, so the new row is the only one with projectver 0
                                    ' and this UPDATE does not touch it.
                                    command.CommandText = "UPDATE Estimates SET projectver = '" & projectVersion & "' WHERE GUID = '" & projectID.ToString & "' AND projectver = '0'"
                                    command.ExecuteNonQuery()
                                    command.CommandText = "INSERT INTO Estimates " & actProjString & " VALUES " & actProjStringPar
                                Else
                                    WriteToLogFile("update current layer")
                                    ' Plain updates write the row at realVersion, which is 0 here.
                                    command.CommandText = "UPDATE Estimates " & actProjString & " WHERE GUID = '" & projectID.ToString & "' AND projectver = '" & realVersion & "'"
                                End If

                                command.ExecuteNonQuery()
                            End If
                            MyStopwatch1.Stop()
                            WriteToLogFile(MyStopwatch1.ElapsedMilliseconds & " for UpdateProject STEP1 update current layer or insert new")
                            MyStopwatch1.Reset()
                            MyStopwatch1.Start()
                            ' For free fields when archiving, all current XtendedFieldValues rows
                            ' first move to the archive version, and each value is then inserted
                            ' as a new row with ParentGUID '0'. Because values was filled from the
                            ' stored free fields, unchanged ones carry over into the new current
                            ' state.
                            If lstSetValue.FirstOrDefault(Function(c) (c.IsFree)) IsNot Nothing Then


                                If createNew Then
                                    command.CommandText = "UPDATE XtendedFieldValues set ParentGUID = '" & projectVersion & "' WHERE GUID = '" & projectID.ToString & "' AND ParentGUID = '0'"
                                    command.ExecuteNonQuery()
                                End If
                                MyStopwatch1.Stop()
                                WriteToLogFile(MyStopwatch1.ElapsedMilliseconds & " for UpdateProject STEP2 update current layer or insert new")
                                MyStopwatch1.Reset()
                                MyStopwatch1.Start()
                                WriteToLogFile("there are " & lstSetValue.Count & " columns")
                                Dim iprecords = 0
                                Dim uprecords = 0
                                Dim uprecordsexists = 0
                                Dim uprecordsnotexists = 0
                                Dim disptime0 = New Stopwatch
                                Dim disptime1 = New Stopwatch
                                Dim disptime2 = New Stopwatch
                                Dim disptime0ex = New Stopwatch
                                Dim disptime1ex = New Stopwatch
                                ' The index check runs at most once per call, and only on the
                                ' update path.
                                Dim doTableScript As Boolean = True

                                For Each col In lstSetValue.Where(Function(c) (c.IsFree))
                                    disptime0.Start()
                                    Dim validCol = True
                                    If col.UseWhat = 6 AndAlso TypeOf (col.Value) Is DateTime Then
                                        If CDate(col.Value).Year > 1900 Then
                                            Dim strdate = QDAPI.Common.JulianDayFromDateTime(CDate(col.Value), 0).ToString("R").Replace(",", ".")
                                            col.Value = strdate
                                        Else
                                            validCol = False
                                        End If
                                    End If
                                    disptime0.Stop()

                                    If validCol Then
                                        If createNew Then
                                            iprecords += 1
                                            command.CommandText = "INSERT INTO XtendedFieldValues (GUID, ParentGUID, RowIDInNames, BelongsToID, " & col.Field & ") VALUES ( '" & projectID.ToString & "',  '0' , '" & col.RowId & "', '0',  @" & col.Field & ")"

                                        Else
                                            If doTableScript Then
                                                doTableScript = False
                                                ' Any existing index on XtendedFieldValues counts.
                                                ' Only a table with none gets XtendedFV_combined on
                                                ' (GUID, RowIDInNames, ParentGUID), which serves the
                                                ' existence lookups below. A failure to create it is
                                                ' logged, and the update goes on.
                                                command.CommandText = "Select Sql FROM SQLite_master WHERE type = 'index' AND tbl_name = 'XtendedFieldValues'"
                                                Dim indexReader = command.ExecuteReader()
                                                If Not indexReader.HasRows Then
                                                    indexReader.Close()
                                                    Try
                                                        WriteToLogFile("CREATING INDEX")
                                                        command.CommandText = "CREATE Index XtendedFV_combined On XtendedFieldValues (GUID, RowIDInNames, ParentGUID)"
                                                        command.ExecuteNonQuery()
                                                        WriteToLogFile("CREATING INDEX DONE")
                                                    Catch ex As Exception
                                                        WriteToLogFile(ex.Message)
                                                        WriteToLogFile("CREATING INDEX FAILED")
                                                    End Try

                                                Else
                                                    indexReader.Close()

                                                End If

                                            End If

                                            disptime1.Start()
                                            uprecords += 1

                                            ' Update-or-insert: the row for this project, RowID
                                            ' and ParentGUID realVersion is updated if present,
                                            ' and otherwise a new row is inserted with BelongsToID
                                            ' '0'.
                                            command.CommandText = "SELECT ROWID from XtendedFieldValues where GUID =  '" & projectID.ToString & "' and RowIDInNames = '" & col.RowId & "' and ParentGUID = '" & realVersion & "' "
                                            Dim readerCheck As SQLiteDataReader
                                            readerCheck = command.ExecuteReader()
                                            Dim exro = readerCheck.Read()
                                            readerCheck.Close()
                                            disptime1.Stop()

                                            If exro Then
                                                uprecordsexists += 1
                                                WriteToLogFile("update XtendedFieldValues")
                                                command.CommandText = "UPDATE XtendedFieldValues set " & col.Field & " =  @" & col.Field & " WHERE GUID = '" & projectID.ToString & "' and RowIDInNames = '" & col.RowId & "' and ParentGUID = '" & realVersion & "'"
                                            Else
                                                uprecordsnotexists += 1
                                                command.CommandText = "INSERT INTO XtendedFieldValues (GUID, ParentGUID, RowIDInNames, BelongsToID, " & col.Field & ") VALUES ( '" & projectID.ToString & "',  '" & realVersion & "' , '" & col.RowId & "', '0',  @" & col.Field & ")"
                                            End If
                                        End If
                                        ' A Nothing value runs no statement, so its free-field row
                                        ' is left unchanged or, when archiving, not created.
                                        If col.Value IsNot Nothing Then
                                            disptime2.Start()
                                            command.Parameters.Add(New SQLiteParameter("@" & col.Field, col.Value.ToString()))

                                            command.ExecuteNonQuery()
                                            disptime2.Stop()
                                        End If
                                    End If
                                Next
                                ' The stopwatches and counters only feed these log lines.
                                WriteToLogFile("BEF ST3 st1: " & disptime0.ElapsedMilliseconds & " st2: " & disptime1.ElapsedMilliseconds & " st3: " & disptime2.ElapsedMilliseconds)
                                WriteToLogFile("STEP3 there are " & iprecords & " inserts and " & uprecords & " updates with " & uprecordsexists & " exists and " & uprecordsnotexists & " not exists")
                            End If
                            MyStopwatch1.Stop()
                            WriteToLogFile(MyStopwatch1.ElapsedMilliseconds & " for UpdateProject STEP3 update current layer or insert new")
                        End If
                        transaction.Commit()
                    Catch ex As Exception
                        WriteToLogFile(ex.Message)
                        WriteToLogFile("error ex1")
                        transaction.Rollback()
                        ' Inner failures are rolled back and rethrown as
                        ' ProjectUpdateFailedException with the original message; the outer Catch
                        ' logs the exception again and passes it on.
                        Throw New ProjectUpdateFailedException(ex.Message)
                    End Try
                End Using
            End Using
        Catch exSub As Exception
            WriteToLogFile(exSub.Message)
            WriteToLogFile("error ex2")
            Throw exSub
        Finally
            If Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
        End Try
        MyStopwatch.Stop()
        WriteToLogFile(MyStopwatch.ElapsedMilliseconds & " for UpdateProject TOTAL TIME of " & projectID.ToString & " values length: " & values.Count & " projVErsion: " & projectVersion)
    End Sub

    ''' <summary>
    ''' Returns the bare file names, without folders, of the *.qdc files directly in the user's
    ''' Documents folder; subfolders are not searched. Shared, so it needs neither an instance nor
    ''' Initialize.
    ''' </summary>
    Public Shared Function GetDatabases() As List(Of String)
        Dim dbm As New List(Of String)
        Dim di = New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
        For Each fi In di.GetFiles("*.qdc")
            dbm.Add(fi.Name)
        Next
        Return dbm
    End Function
End Class
