' Keeps the shared plumbing of a user-licensing server: locating its working folder, importing
' user lists, syncing spreadsheet sheets and maintaining a SQLite database named serverdata.s3db.
' GetOperatingPath is the root of every file path used here; it depends on GetContext, which is
' cached once per process, and on registry values read through GetTheKey. A FileDescriptor
' persisted as XML tells GetUsersInfo how to split a CSV or spreadsheet into UserData records,
' which UpdateUsersDatabase then writes over the Users and Groups tables. ReadUsersDatabase feeds
' both ReadGroupToWorksheet and RecordAFullGroup, so sheet and database share one fixed column
' layout. Database members open and close their own connection per call, and most report failure
' through a message box, while a few return an error string instead.
Imports System.IO
Imports System.Xml.Serialization
Imports SpreadsheetGear

Public Module CommonFunctions

    ''' <summary>
    ''' Which host the code runs under; None only marks that GetContext has not resolved the value
    ''' yet.
    ''' </summary>
    Public Enum Context
        None
        ProMoPlus
        LicenseServer
    End Enum
    ''' <summary>
    ''' Cache filled on the first GetContext call and never reset, so the context is fixed for the
    ''' life of the process.
    ''' </summary>
    Private StoredContext As Context = Context.None

#Region "registry and config file"

    ''' <summary>
    ''' Resolves the folder every data file is read from or written to, always ending with a
    ''' backslash. The ProMoPlus context returns the assembly folder straight away and ignores the
    ''' registry; otherwise the registry flag picks between the configured working directory and the
    ''' assembly folder.
    ''' </summary>
    Public Function GetOperatingPath() As String
        Dim Path As String = ""

        '05 févr. 2017 : if we are under Plus, we must override the use of the working folder from registry
        If GetContext() = Context.ProMoPlus Then
            'we take the path of the running assembly
            '***********************
            Path = AppDomain.CurrentDomain.BaseDirectory
            'ensure the path ends with a back slash
            If Right(" " & Path, 1) <> "\" Then Path &= "\"
            ' Returning here keeps the registry lookups below from running in the ProMoPlus
            ' context.
            Return Path
            '***********************
        End If

        ' Reads the registry on every call with no caching, so a change to the flag takes effect
        ' on the next path lookup.
        If GetUseWorkingDirectory() = True Then
            ' If the WorkingDirectory value is missing, this yields "", and the suffix step below
            ' turns it into "\".
            Path = GetWorkingDirectory()
        Else
            'for debugging
            If Debugger.IsAttached = True AndAlso Environment.UserName = "devuser" Then
                ' Special folder used only while a debugger is attached under one particular user
                ' name.
                Path = "C:\Pro\7.00 sources files\Shared\IXDAZA\TCPIP_Token_Server\Monitor\Monitor\bin\x86\Debug"
            Else
                Path = AppDomain.CurrentDomain.BaseDirectory
            End If
        End If
        'ensure the path ends with a back slash
        If Right(" " & Path, 1) <> "\" Then Path &= "\"
        ' Prefixing a space lets Right work on an empty string: "" becomes " ", which does not end
        ' in "\", so "\" is returned; "C:\Data" becomes "C:\Data\".
        Return Path
    End Function

    ''' <summary>
    ''' Decides the context once by looking for ProMoPlus.exe next to the running assembly and
    ''' stores it in StoredContext. Any other layout is treated as LicenseServer.
    ''' </summary>
    Public Function GetContext() As Context
        If StoredContext = Context.None Then
            ' BaseDirectory normally already ends in a separator, so the joined path carries a
            ' doubled backslash, which File.Exists accepts.
            If File.Exists(AppDomain.CurrentDomain.BaseDirectory & "\ProMoPlus.exe") = True Then
                StoredContext = Context.ProMoPlus
                Return Context.ProMoPlus
            Else
                StoredContext = Context.LicenseServer
                Return Context.LicenseServer
            End If
        Else
            Return StoredContext
        End If
    End Function

    ''' <summary>
    ''' True only when the registry value equals the string "true"; a missing key or value gives ""
    ''' and therefore False.
    ''' </summary>
    Public Function GetUseWorkingDirectory() As Boolean
        Dim Value As String = ""
        Value = GetTheKey("UseWorkingDirectory")
        If Value = "true" Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns the configured working folder with a trailing backslash added, or "" when the value
    ''' is blank or missing.
    ''' </summary>
    Public Function GetWorkingDirectory() As String
        Dim Value As String = ""
        Value = GetTheKey("WorkingDirectory")
        'ensure the path ends with a back slash
        If Trim(Value) <> "" AndAlso Right(" " & Value, 1) <> "\" Then Value &= "\"
        Return Trim(Value)
    End Function

    ''' <summary>
    ''' Reads a value under a fixed subkey of HKEY_LOCAL_MACHINE and returns it as text, or "" when
    ''' the subkey or value is absent or unreadable. Callers cannot tell a missing value apart from
    ''' an empty one.
    ''' </summary>
    Friend Function GetTheKey(ByVal Variable As String) As String
        Dim RegKey As Microsoft.Win32.RegistryKey = Nothing
        RegKey = Microsoft.Win32.Registry.LocalMachine
        RegKey = RegKey.OpenSubKey("Software\IXDAZA\IPServer")
        If RegKey IsNot Nothing Then
            Try
                ' GetValue returns Nothing for a missing value name, so ToString throws and the
                ' empty Catch turns that into the "" fallback below.
                Return RegKey.GetValue(Variable).ToString()
            Catch
            End Try
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Column mapping for a user-import file, saved to and loaded from UsersList_Descriptor.XML
    ''' through XmlSerializer, so its public fields make up the XML shape.
    ''' </summary>
    Public Class FileDescriptor
        ''' <summary>
        ''' Selects the reader in GetUsersInfo: CSV uses a text reader, and every other value goes
        ''' through the spreadsheet branch.
        ''' </summary>
        Public Enum FileFormat
            CSV
            Excel
        End Enum
        ''' <summary>
        ''' Meaning of one source column; None columns are skipped, and several columns may share a
        ''' value, in which case their texts are joined with a space.
        ''' </summary>
        Public Enum MappedField
            None
            ID
            Name
            Group
            Company
            Email
            Telephone
            Password
            Comment
            MustImport
        End Enum
        ''' <summary>
        ''' Mapped by GetUsersInfo to ";", ",", ":", tab and "|" respectively.
        ''' </summary>
        Public Enum Separator
            SemiColon
            Coma
            Colon
            Tab
            Splitter
        End Enum
        ''' <summary>
        ''' Stored with the descriptor; GetUsersInfo does not read it.
        ''' </summary>
        Public Enum WhichUsers
            PMUsers
            NTUsers
            LicenseServerUsers
        End Enum

        ''' <summary>
        ''' Name of the file relative to GetOperatingPath; GetUsersInfo trims it and rejects a blank
        ''' name.
        ''' </summary>
        Public FileName As String = "UsersList.CSV"
        Public Format As FileFormat = FileFormat.CSV
        Public TheSeparator As Separator = Separator.SemiColon
        Public CreateWhichUsers As WhichUsers = WhichUsers.PMUsers
        ''' <summary>
        ''' Ten slots, indices 0 to 9, one per source column from the left; GetUsersInfo reads
        ''' exactly these ten columns.
        ''' </summary>
        Public Fields(9) As MappedField
    End Class

    ''' <summary>
    ''' Loads the saved descriptor from the operating folder. Nothing with ErrorMessage untouched
    ''' means no file exists, while Nothing with ErrorMessage set means the file could not be
    ''' opened.
    ''' </summary>
    Public Function ReadFormatFromFile(ByRef ErrorMessage As String) As FileDescriptor
        Dim Path As String = GetOperatingPath()
        If Directory.Exists(Path) = True AndAlso File.Exists(Path & "UsersList_Descriptor.XML") = True Then
            Dim FD As New FileDescriptor
            ' FD is passed ByRef, so Deserialize replaces it with the loaded object; if the XML
            ' content cannot be parsed, FD keeps its defaults and Msg is still "".
            Dim Msg As String = Deserialize(FD, Path & "UsersList_Descriptor.XML")
            If Msg = "" Then
                Return FD
            Else
                ErrorMessage = Msg
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Replaces the descriptor file with a fresh serialization of Obj and returns "" on success or
    ''' a message on failure.
    ''' </summary>
    Public Function SerializeFileDescriptor(ByVal Obj As FileDescriptor) As String
        Dim Path As String = GetOperatingPath()
        If Directory.Exists(Path) = True Then
            If File.Exists(Path & "UsersList_Descriptor.XML") = True Then
                Try
                    ' The old file is deleted first so StreamWriter starts from an empty file; if
                    ' the delete fails, nothing is written.
                    File.Delete(Path & "UsersList_Descriptor.XML")
                Catch ex As Exception
                    Return "Cannot delete XML file. " & ex.Message
                End Try
            End If
            Return Serialize(Obj, Path & "UsersList_Descriptor.XML")
        Else
            Return "Wrong path or file name!"
        End If
    End Function
    ''' <summary>
    ''' Returns "" whenever the file opens, even if its content is not a valid descriptor, because
    ''' the inner Catch swallows parse errors and leaves Obj as passed in.
    ''' </summary>
    Private Function Deserialize(ByRef Obj As FileDescriptor, ByVal XMLFile As String) As String
        Dim objStreamReader As StreamReader
        Try
            objStreamReader = New StreamReader(XMLFile)
            Dim x As New XmlSerializer(Obj.GetType)
            Try
                ' The result of XmlSerializer.Deserialize is an Object; assigning it to the
                ' FileDescriptor parameter relies on VB's implicit conversion.
                Obj = x.Deserialize(objStreamReader)
            Catch
                'avoid error if no record in file
            End Try
            objStreamReader.Close()
            Return ""
        Catch ex As Exception
            Return "Cannot read from XML file! " & ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Writes Obj as XML to XMLFile and returns "" or the exception text. If an exception occurs,
    ''' the writer is not closed here.
    ''' </summary>
    Private Function Serialize(ByRef Obj As FileDescriptor, ByVal XMLFile As String) As String
        Dim writer As StreamWriter
        Try
            writer = New StreamWriter(XMLFile)
            Dim x As New XmlSerializer(Obj.GetType)
            x.Serialize(writer, Obj)
            writer.Close()
            Return ""
        Catch ex As Exception
            Return "Cannot serialize to XML file. " & ex.Message
        End Try
    End Function

#End Region

#Region "Import users file"

    ''' <summary>
    ''' One imported user; ID becomes the login key and Group the BelongingGroup when
    ''' UpdateUsersDatabase writes the record.
    ''' </summary>
    Public Structure UserData
        Public ID As String
        Public Name As String
        Public Group As String
        Public Company As String
        Public Email As String
        Public Telephone As String
        Public Password As String
        Public Comment As String
    End Structure

    ''' <summary>
    ''' Parses the descriptor's file into users keyed by ID, keeping the first row for each ID. It
    ''' returns Nothing with ErrorMessage set on any failure. A row is kept when no column is mapped
    ''' to MustImport, or when its MustImport cell is non-blank. A kept row with an empty ID aborts
    ''' the whole import.
    ''' </summary>
    Public Function GetUsersInfo(ByVal FD As FileDescriptor, ByRef ErrorMessage As String) As Dictionary(Of String, UserData)
        If IsNothing(FD) = True Then
            ErrorMessage = "Must provide a valid file descriptor"
            Return Nothing
        End If
        ' A blank name is reported here so that Path & "" does not resolve to the folder itself.
        If FD.FileName.Trim = "" Then
            ErrorMessage = "File does not exist! " & FD.FileName
            Return Nothing
        End If
        Dim Path As String = GetOperatingPath()
        If Directory.Exists(Path) = True Then
            If File.Exists(Path & FD.FileName.Trim) = True Then
                ' ";" is the starting value, so a Separator outside the five cases below still
                ' splits on semicolons.
                Dim Splitter As String = ";"
                Select Case FD.TheSeparator
                    Case FileDescriptor.Separator.Colon : Splitter = ":"
                    Case FileDescriptor.Separator.Coma : Splitter = ","
                    Case FileDescriptor.Separator.SemiColon : Splitter = ";"
                    Case FileDescriptor.Separator.Splitter : Splitter = "|"
                    Case FileDescriptor.Separator.Tab : Splitter = vbTab
                End Select
                ' Both branches below run the same column-mapping rules and differ only in how a
                ' cell's text is obtained.
                Select Case FD.Format
                    Case FileDescriptor.FileFormat.CSV
                        'verify access to file
                        Try
                            ' Opening with FileShare.None fails if any other process holds the
                            ' file open, which turns a locked file into a clear message before
                            ' parsing starts. The probe stream is closed right away.
                            Dim File2Test As New FileStream(Path & FD.FileName.Trim, FileMode.Open, FileAccess.Read, FileShare.None)
                            File2Test.Close()
                        Catch
                            'we did not have exclusive access!
                            ErrorMessage = "Cannot get exclusive access to file " & FD.FileName.Trim & "!"
                            Return Nothing
                        End Try
                        '-----------------------
                        Dim Reader As StreamReader = Nothing
                        Try
                            Reader = New StreamReader(Path & FD.FileName.Trim)
                            ' Physical line counter, starting at 1 for the first line, used only
                            ' in the empty-ID error message.
                            Dim Cpt As Integer = 0
                            Dim Result As New Dictionary(Of String, UserData)
                            While Reader.EndOfStream = False
                                Cpt += 1
                                Dim LineFromFile As String = Reader.ReadLine
                                Dim OneLine As UserData = Nothing
                                ' Split is done on the separator alone, so a quoted field that
                                ' contains the separator is cut into two columns. Quotes are
                                ' stripped afterwards.
                                Dim LineElement() As String = Split(LineFromFile, Splitter)
                                ' Lines without a single separator, blank lines included, are
                                ' skipped rather than treated as errors.
                                If LineElement.Length > 1 Then
                                    Dim MustImport As Boolean = False
                                    Dim GotMustImportField As Boolean = False
                                    ' Walks all ten mapped slots. A slot that is mapped but lies
                                    ' past the end of a short line raises IndexOutOfRange, which
                                    ' the outer Catch reports as a mapping error.
                                    For Cpt2 As Integer = 0 To 9
                                        ' When two columns map to Name, e.g. "John" and "Smith",
                                        ' the second pass appends to give "John Smith"; the text
                                        ' is then trimmed and all double quotes are removed.
                                        If FD.Fields(Cpt2) = FileDescriptor.MappedField.Name Then
                                            ' OneLine starts as Nothing, so its strings are
                                            ' Nothing, and VB compares Nothing as equal to "",
                                            ' which sends the first value down the Else path.
                                            If OneLine.Name <> "" Then
                                                OneLine.Name &= " " & LineElement(Cpt2)
                                            Else
                                                OneLine.Name = LineElement(Cpt2)
                                            End If
                                            OneLine.Name = OneLine.Name.Trim.Replace(ControlChars.Quote, "")
                                        ElseIf FD.Fields(Cpt2) = FileDescriptor.MappedField.MustImport Then
                                            GotMustImportField = True
                                            ' Any non-blank text counts as import-yes; "0" or "N"
                                            ' would still import the row.
                                            If LineElement(Cpt2).Trim <> "" Then
                                                MustImport = True
                                            End If
                                        ElseIf FD.Fields(Cpt2) = FileDescriptor.MappedField.ID Then
                                            If OneLine.ID <> "" Then
                                                OneLine.ID &= " " & LineElement(Cpt2)
                                            Else
                                                OneLine.ID = LineElement(Cpt2)
                                            End If
                                            OneLine.ID = OneLine.ID.Trim.Replace(ControlChars.Quote, "")
                                        ElseIf FD.Fields(Cpt2) = FileDescriptor.MappedField.Group Then
                                            If OneLine.Group <> "" Then
                                                OneLine.Group &= " " & LineElement(Cpt2)
                                            Else
                                                OneLine.Group = LineElement(Cpt2)
                                            End If
                                            OneLine.Group = OneLine.Group.Trim.Replace(ControlChars.Quote, "")
                                        ElseIf FD.Fields(Cpt2) = FileDescriptor.MappedField.Company Then
                                            If OneLine.Company <> "" Then
                                                OneLine.Company &= " " & LineElement(Cpt2)
                                            Else
                                                OneLine.Company = LineElement(Cpt2)
                                            End If
                                            OneLine.Company = OneLine.Company.Trim.Replace(ControlChars.Quote, "")
                                        ElseIf FD.Fields(Cpt2) = FileDescriptor.MappedField.Email Then
                                            If OneLine.Email <> "" Then
                                                OneLine.Email &= " " & LineElement(Cpt2)
                                            Else
                                                OneLine.Email = LineElement(Cpt2)
                                            End If
                                            OneLine.Email = OneLine.Email.Trim.Replace(ControlChars.Quote, "")
                                        ElseIf FD.Fields(Cpt2) = FileDescriptor.MappedField.Telephone Then
                                            If OneLine.Telephone <> "" Then
                                                OneLine.Telephone &= " " & LineElement(Cpt2)
                                            Else
                                                OneLine.Telephone = LineElement(Cpt2)
                                            End If
                                            OneLine.Telephone = OneLine.Telephone.Trim.Replace(ControlChars.Quote, "")
                                        ElseIf FD.Fields(Cpt2) = FileDescriptor.MappedField.Password Then
                                            If OneLine.Password <> "" Then
                                                OneLine.Password &= " " & LineElement(Cpt2)
                                            Else
                                                OneLine.Password = LineElement(Cpt2)
                                            End If
                                            OneLine.Password = OneLine.Password.Trim.Replace(ControlChars.Quote, "")
                                        ElseIf FD.Fields(Cpt2) = FileDescriptor.MappedField.Comment Then
                                            If OneLine.Comment <> "" Then
                                                OneLine.Comment &= " " & LineElement(Cpt2)
                                            Else
                                                OneLine.Comment = LineElement(Cpt2)
                                            End If
                                            OneLine.Comment = OneLine.Comment.Trim.Replace(ControlChars.Quote, "")
                                        End If
                                    Next
                                    ' With no MustImport column mapped, every row is a candidate;
                                    ' with one mapped, rows whose cell is blank are silently
                                    ' dropped before the ID check.
                                    If MustImport = True OrElse GotMustImportField = False Then
                                        If OneLine.ID <> "" Then
                                            ' Duplicate IDs are ignored after the first, so later
                                            ' rows never overwrite earlier ones.
                                            If Result.ContainsKey(OneLine.ID) = False Then
                                                ' Only a row with no Group column mapped gets the
                                                ' default; a mapped but blank Group cell stays "".
                                                If IsNothing(OneLine.Group) Then OneLine.Group = "Generic Group"
                                                Result.Add(OneLine.ID, OneLine)
                                            End If
                                        Else
                                            ' An empty ID usually means no column was mapped to
                                            ' ID, so the whole import stops at the first such row.
                                            ErrorMessage = "Must map at least one field or you mapped a field which is behond the bounds of the file! Check line " & Cpt.ToString
                                            Return Nothing
                                        End If
                                    End If
                                End If
                            End While
                            'return the result
                            Return Result
                        Catch ex As Exception
                            ErrorMessage = "Must map at least one field or you mapped a field which is behond the bounds of the file! " & ex.Message
                            Return Nothing
                        Finally
                            ' Finally runs on every Return inside the Try, so the reader is closed
                            ' on success as well as on error.
                            If Not IsNothing(Reader) Then Reader.Close()
                        End Try
                    ' Covers FileFormat.Excel and any other value, and reads the file through
                    ' SpreadsheetGear.
                    Case Else
                        Try
                            ' Same exclusive-access probe as the CSV branch, run before the
                            ' workbook loader opens the file.
                            Dim File2Test2 As New FileStream(Path & FD.FileName.Trim, FileMode.Open, FileAccess.Read, FileShare.None)
                            File2Test2.Close()
                        Catch
                            'we did not have exclusive access!
                            ErrorMessage = "Cannot get exclusive access to file " & FD.FileName.Trim & "!"
                            Return Nothing
                        End Try
                        '----------------
                        Dim Workbook As IWorkbook = Nothing
                        Try
                            Workbook = Factory.GetWorkbook(Path & FD.FileName.Trim)
                            ' Only the first worksheet is read.
                            Dim Worksheet As IWorksheet = Workbook.Worksheets(0)
                            Dim ResultFromXLS As New Dictionary(Of String, UserData)
                            ' Rows run from index 0 up to the used-range row count, and every row
                            ' is processed. Unlike the CSV branch, no row is skipped for having
                            ' too few cells, so a blank row that is imported reaches the empty-ID
                            ' error.
                            For Cpt As Integer = 0 To Worksheet.UsedRange.RowCount - 1
                                Dim OneLineFromXLS As New UserData
                                Dim MustImport2 As Boolean = False
                                Dim GotMustImportField2 As Boolean = False
                                For Cpt2 As Integer = 0 To 9
                                    If FD.Fields(Cpt2) = FileDescriptor.MappedField.Name Then
                                        If OneLineFromXLS.Name <> "" Then
                                            ' Cells are addressed with zero-based row and column
                                            ' indexes, and .Text gives the displayed text, so
                                            ' numbers arrive formatted as shown in the sheet.
                                            OneLineFromXLS.Name &= " " & Worksheet.Cells(Cpt, Cpt2).Text
                                        Else
                                            OneLineFromXLS.Name = Worksheet.Cells(Cpt, Cpt2).Text
                                        End If
                                        OneLineFromXLS.Name = OneLineFromXLS.Name.Trim.Replace(ControlChars.Quote, "")
                                    ElseIf FD.Fields(Cpt2) = FileDescriptor.MappedField.MustImport Then
                                        GotMustImportField2 = True
                                        If Worksheet.Cells(Cpt, Cpt2).Text.Trim <> "" Then
                                            MustImport2 = True
                                        End If
                                    ElseIf FD.Fields(Cpt2) = FileDescriptor.MappedField.ID Then
                                        If OneLineFromXLS.ID <> "" Then
                                            OneLineFromXLS.ID &= " " & Worksheet.Cells(Cpt, Cpt2).Text
                                        Else
                                            OneLineFromXLS.ID = Worksheet.Cells(Cpt, Cpt2).Text
                                        End If
                                        OneLineFromXLS.ID = OneLineFromXLS.ID.Trim.Replace(ControlChars.Quote, "")
                                    ElseIf FD.Fields(Cpt2) = FileDescriptor.MappedField.Group Then
                                        If OneLineFromXLS.Group <> "" Then
                                            OneLineFromXLS.Group &= " " & Worksheet.Cells(Cpt, Cpt2).Text
                                        Else
                                            OneLineFromXLS.Group = Worksheet.Cells(Cpt, Cpt2).Text
                                        End If
                                        OneLineFromXLS.Group = OneLineFromXLS.Group.Trim.Replace(ControlChars.Quote, "")
                                    ElseIf FD.Fields(Cpt2) = FileDescriptor.MappedField.Company Then
                                        If OneLineFromXLS.Company <> "" Then
                                            OneLineFromXLS.Company &= " " & Worksheet.Cells(Cpt, Cpt2).Text
                                        Else
                                            OneLineFromXLS.Company = Worksheet.Cells(Cpt, Cpt2).Text
                                        End If
                                        OneLineFromXLS.Company = OneLineFromXLS.Company.Trim.Replace(ControlChars.Quote, "")
                                    ElseIf FD.Fields(Cpt2) = FileDescriptor.MappedField.Email Then
                                        If OneLineFromXLS.Email <> "" Then
                                            OneLineFromXLS.Email &= " " & Worksheet.Cells(Cpt, Cpt2).Text
                                        Else
                                            OneLineFromXLS.Email = Worksheet.Cells(Cpt, Cpt2).Text
                                        End If
                                        OneLineFromXLS.Email = OneLineFromXLS.Email.Trim.Replace(ControlChars.Quote, "")
                                    ElseIf FD.Fields(Cpt2) = FileDescriptor.MappedField.Telephone Then
                                        If OneLineFromXLS.Telephone <> "" Then
                                            OneLineFromXLS.Telephone &= " " & Worksheet.Cells(Cpt, Cpt2).Text
                                        Else
                                            OneLineFromXLS.Telephone = Worksheet.Cells(Cpt, Cpt2).Text
                                        End If
                                        OneLineFromXLS.Telephone = OneLineFromXLS.Telephone.Trim.Replace(ControlChars.Quote, "")
                                    ElseIf FD.Fields(Cpt2) = FileDescriptor.MappedField.Password Then
                                        If OneLineFromXLS.Password <> "" Then
                                            OneLineFromXLS.Password &= " " & Worksheet.Cells(Cpt, Cpt2).Text
                                        Else
                                            OneLineFromXLS.Password = Worksheet.Cells(Cpt, Cpt2).Text
                                        End If
                                        OneLineFromXLS.Password = OneLineFromXLS.Password.Trim.Replace(ControlChars.Quote, "")
                                    ElseIf FD.Fields(Cpt2) = FileDescriptor.MappedField.Comment Then
                                        If OneLineFromXLS.Comment <> "" Then
                                            OneLineFromXLS.Comment &= " " & Worksheet.Cells(Cpt, Cpt2).Text
                                        Else
                                            OneLineFromXLS.Comment = Worksheet.Cells(Cpt, Cpt2).Text
                                        End If
                                        OneLineFromXLS.Comment = OneLineFromXLS.Comment.Trim.Replace(ControlChars.Quote, "")
                                    End If
                                Next
                                ' Same keep-or-drop rule as the CSV branch: rows are dropped only
                                ' when a MustImport column exists and its cell is blank.
                                If MustImport2 = True OrElse GotMustImportField2 = False Then
                                    If OneLineFromXLS.ID <> "" Then
                                        If ResultFromXLS.ContainsKey(OneLineFromXLS.ID) = False Then
                                            If IsNothing(OneLineFromXLS.Group) Then OneLineFromXLS.Group = "Generic Group"
                                            ResultFromXLS.Add(OneLineFromXLS.ID, OneLineFromXLS)
                                        End If
                                    Else
                                        ErrorMessage = "Must map at least one field or you mapped a field which is behond the bounds of the file! Check line " & (Cpt + 1.ToString)
                                        Return Nothing
                                    End If
                                End If
                            Next
                            Return ResultFromXLS
                        Catch ex As Exception
                            ErrorMessage = "Must map at least one field or you mapped a field which is behond the bounds of the file! " & ex.Message
                            Return Nothing
                        Finally
                            ' Closing in Finally releases the workbook on every exit path,
                            ' including the early Return on an empty ID.
                            If Not IsNothing(Workbook) Then Workbook.Close()
                        End Try
                End Select
            Else
                ' Path already ends with a backslash, so the message shows the full file path.
                ErrorMessage = "File does not exist! " & Path & FD.FileName.Trim
                Return Nothing
            End If
        Else
            ErrorMessage = "Path does not exist! " & Path
            Return Nothing
        End If
    End Function

#End Region

#Region "Manage worksheets"

    ''' <summary>
    ''' Fills a sheet with the stored users of one group, starting at zero-based row 3 (the fourth
    ''' visible row). Columns 3 to 8 hold login, Y/N edit flag, full name, telephone, email and
    ''' company, the same layout RecordAFullGroup reads back. It returns True whenever a sheet is
    ''' supplied, even when the group has no users.
    ''' </summary>
    Public Function ReadGroupToWorksheet(ByRef Worksheet As IWorksheet, ByVal GroupName As String) As Boolean
        If IsNothing(Worksheet) = False Then
            Dim ListOfUsers As List(Of User) = Nothing
            Dim ListOfUsersRead As Dictionary(Of String, List(Of User)) = CommonFunctions.ReadUsersDatabase(GroupName)
            If IsNothing(ListOfUsersRead) = False AndAlso ListOfUsersRead.Count > 0 Then
                ' The dictionary is keyed by the BelongingGroup text as stored, so GroupName must
                ' match it exactly for this lookup to find the list.
                ListOfUsers = ListOfUsersRead(GroupName)
                If IsNothing(ListOfUsers) = False Then
                    ' Zero-based row 3 is row 4 in the spreadsheet, below the header rows.
                    Dim Line As Integer = 3 '4 is index = 3!!!
                    For Each TheUser As User In ListOfUsers
                        ' Logins are written upper-cased to match how RecordAFullGroup compares
                        ' them.
                        Worksheet.Cells(Line, 3).Value = TheUser.Login.ToUpper.Trim
                        Worksheet.Cells(Line, 5).Value = TheUser.FullName
                        Worksheet.Cells(Line, 6).Value = TheUser.Telephone
                        Worksheet.Cells(Line, 7).Value = TheUser.Email
                        Worksheet.Cells(Line, 8).Value = TheUser.Company
                        If TheUser.CanEdit = False Then
                            Worksheet.Cells(Line, 4).Value = "N"
                        Else
                            Worksheet.Cells(Line, 4).Value = "Y"
                        End If
                        Line += 1
                        ' Line is incremented before the test, so rows 3 to 5003 can be filled, at
                        ' most 5001 users, matching the range RecordAFullGroup scans.
                        If Line > 5003 Then Exit For
                    Next
                    ' Row heights are refitted over the block from row 3 to row 5002 after the
                    ' values are written.
                    Worksheet.Range(3, 3, 5002, 8).EntireRow.AutoFit()
                End If
            End If

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Saves the sheet rows whose column 2 equals CurrentGroupName back to the database in three
    ''' passes: validate, write, then delete stored users absent from the sheet. It returns False
    ''' after showing a message on any check or database failure. Rows for other groups in the sheet
    ''' are ignored.
    ''' </summary>
    Public Function RecordAFullGroup(ByVal Worksheet As IWorksheet, ByVal CurrentGroupName As String) As Boolean
        If IsNothing(Worksheet) = False Then
            'load the current version
            Dim ListOfUsers As List(Of User) = Nothing
            ' The group's current users are read first, so the loops below can tell an update from
            ' an insert and find users to delete.
            Dim ListOfUsersRead As Dictionary(Of String, List(Of User)) = CommonFunctions.ReadUsersDatabase(CurrentGroupName)
            If IsNothing(ListOfUsersRead) = False AndAlso ListOfUsersRead.Count > 0 Then
                ListOfUsers = ListOfUsersRead(CurrentGroupName)
            End If
            '-------------------------
            Dim SQLiteConnection As SQLite.SQLiteConnection = Nothing
            Dim locUserConnStr As String = GetOperatingPath() & "serverdata.s3db" 'change here to the active user db path
            ' Unlike CreateUserDatabase, this does not create a missing file; it stops with a
            ' message instead.
            If File.Exists(locUserConnStr) = False Then
                MsgBox("Database of users is not yet created!", MsgBoxStyle.Exclamation, "Missing database!")
                Return False
            End If
            Try
                SQLiteConnection = New SQLite.SQLiteConnection
                Dim MyCommand As New SQLite.SQLiteCommand
                Try
                    ' The same connection string is repeated in every database member here;
                    ' New=True lets the provider create the file if it is missing, and
                    ' Synchronous=Off trades durability for speed.
                    SQLiteConnection.ConnectionString = "Data Source=" & locUserConnStr & ";PRAGMA encoding = ""UTF-8"";New=True;Compress=True;Synchronous=Off;DateTimeFormat=JulianDay"
                    SQLiteConnection.Open()
                Catch ex As Exception
                    MsgBox("Cannot connect to serverdata.s3db!" & vbCrLf & "You may need to delete the file and restore it from serverdata.bak" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Cannot open connection!")
                    Return False
                End Try
                '================================
                Dim SQLReader As SQLite.SQLiteCommand = Nothing
                ' Filled only in the second pass; the delete pass keeps exactly the logins listed
                ' here.
                Dim ListOfUsersInTheFile As New List(Of String)
                'check if at least one user of the group belong to another group
                Dim RowCounter As Integer = 0 'Index of row are zero based but we solve the first worksheets 2 lines (1 and 2, vs index 0,1
                'and in this loop we do not process any user who is already in the list of active users for this group
                For LineInExcel As Integer = 3 To 5003
                    ' The group cell is compared upper-cased and trimmed, while a blank
                    ' CurrentGroupName matches no row, so nothing is saved and the delete pass
                    ' removes no one.
                    If CurrentGroupName.ToUpper.Trim = Worksheet.Cells(LineInExcel, 2).Text.ToUpper.Trim AndAlso CurrentGroupName.Trim <> "" Then
                        Dim Login As String = Worksheet.Cells(LineInExcel, 3).Text.ToUpper.Trim
                        If Login <> "" Then
                            ' Counts every non-blank login of this group, including ones already
                            ' stored, so the capacity check compares the full sheet list.
                            RowCounter += 1 'see comment above
                            'does the current user was in the group
                            Dim UserFound As Boolean = False
                            ' The other-group lookup runs only when the group already has stored
                            ' users; for an empty group, a login owned elsewhere meets the UNIQUE
                            ' Login column on insert, and the outer Catch reports it.
                            If IsNothing(ListOfUsers) = False AndAlso ListOfUsers.Count > 0 Then
                                Dim Pos As Integer = -1
                                For Cpt As Integer = 0 To ListOfUsers.Count - 1
                                    If ListOfUsers(Cpt).Login = Login Then
                                        Pos = Cpt
                                        Exit For
                                    End If
                                Next
                                ' Pos -1 means the login is new to this group, so the database is
                                ' asked which group, if any, already holds it.
                                If Pos = -1 Then
                                    'the user is not yet in the group, check if it belongs to another group
                                    SQLReader = New SQLite.SQLiteCommand("SELECT BelongingGroup FROM Users WHERE Login = @Login", SQLiteConnection)
                                    ' The login parameter is upper-cased, matching how every
                                    ' writer in this module stores logins.
                                    AddParameter2Cmd(SQLReader, "@Login", DbType.String, 8, NeverNull(Login.ToUpper.Trim))
                                    Dim da As New SQLite.SQLiteDataAdapter(SQLReader)
                                    Dim ExistingGroup As New DataTable
                                    da.Fill(ExistingGroup)
                                    Dim GroupToReport As String = ""
                                    For Each RecordFromTable As DataRow In ExistingGroup.Rows
                                        GroupToReport = RecordFromTable(0)
                                        Exit For
                                    Next
                                    ' Only the first matching row matters because Login is UNIQUE
                                    ' in the Users table; one hit aborts the save before any
                                    ' write.
                                    If GroupToReport <> "" Then
                                        MsgBox("The user " & Login & " belongs to the group " & GroupToReport & "!" & vbCrLf & vbCrLf & "Either remove it from that group or remove it from the current group please.", MsgBoxStyle.Exclamation, "User belongs to two groups!")
                                        Return False
                                    End If

                                End If
                            End If
                        End If
                    End If
                Next
                'ensure we do not try do save more users than the maximum allowed by the groups
                SQLReader = New SQLite.SQLiteCommand("SELECT NumberOfUsers FROM Groups WHERE GroupName = @GroupName", SQLiteConnection)
                ' Group names are stored upper-cased by the writers in this module, so the lookup
                ' name is upper-cased too.
                AddParameter2Cmd(SQLReader, "@GroupName", DbType.String, 8, NeverNull(CurrentGroupName.Trim.ToUpper))
                ' ExecuteScalar gives Nothing when the group row does not exist and CInt(Nothing)
                ' is 0, so any non-empty sheet for an unknown group fails the check below.
                Dim MaxUsers As Integer = CInt(SQLReader.ExecuteScalar())
                ' Example: a group allowing 10 users and a sheet with 12 logins for it shows the
                ' message and writes nothing.
                If MaxUsers < RowCounter Then
                    MsgBox("The current group allows: " & MaxUsers.ToString & " users but your list contains: " & RowCounter.ToString & " users!" & vbCrLf & vbCrLf & "Either remove some users from the list or increase the number of allowed usezrs in the group.", MsgBoxStyle.Exclamation, "Too many users for the group!")
                    Return False
                End If
                'record or update all
                For LineInExcel As Integer = 3 To 5003
                    ' Second pass, writing: the same row filter as the first pass, so only logins
                    ' already counted and validated reach the database.
                    If CurrentGroupName.ToUpper.Trim = Worksheet.Cells(LineInExcel, 2).Text.ToUpper.Trim AndAlso CurrentGroupName.Trim <> "" Then
                        Dim Login As String = Worksheet.Cells(LineInExcel, 3).Text.ToUpper.Trim
                        If Login <> "" Then
                            ' Recorded before the write so the delete pass keeps this login even
                            ' if no update was needed.
                            ListOfUsersInTheFile.Add(Login)
                            Dim FullName As String = Worksheet.Cells(LineInExcel, 5).Text.Trim
                            Dim Telephone As String = Worksheet.Cells(LineInExcel, 6).Text.Trim
                            Dim Email As String = Worksheet.Cells(LineInExcel, 7).Text.Trim
                            Dim Company As String = Worksheet.Cells(LineInExcel, 8).Text.Trim
                            ' The edit flag column is free text; only "y" or "yes" in any case
                            ' grants edit rights, and anything else, including "N" or blank,
                            ' stores False.
                            Dim CanEdit As String = Worksheet.Cells(LineInExcel, 4).Text.Trim
                            Dim WriteRecord As Boolean = False
                            If CanEdit.ToLower.Trim = "y" OrElse CanEdit.ToLower.Trim = "yes" Then WriteRecord = True
                            'If check returned False, then the user does not belong to any other group
                            'so we can proceed: check if the user was in the list of user of the current group
                            If IsNothing(ListOfUsers) = False AndAlso ListOfUsers.Count > 0 Then
                                Dim Pos As Integer = -1
                                For Cpt As Integer = 0 To ListOfUsers.Count - 1
                                    If ListOfUsers(Cpt).Login = Login Then
                                        Pos = Cpt
                                        Exit For
                                    End If
                                Next
                                ' An existing user is rewritten only if at least one of the five
                                ' editable values differs, which leaves WrittenDateTime unchanged
                                ' for untouched rows.
                                If Pos > -1 Then
                                    'the user was in the group
                                    If ListOfUsers(Pos).CanEdit <> WriteRecord OrElse ListOfUsers(Pos).FullName <> FullName OrElse ListOfUsers(Pos).Telephone <> Telephone OrElse ListOfUsers(Pos).Email <> Email OrElse ListOfUsers(Pos).Company <> Company Then
                                        'modify the user
                                        SQLReader = New SQLite.SQLiteCommand("UPDATE Users SET FullName = @FullName, Telephone = @Telephone, Email = @Email, CanEditHisGroup = @CanEditHisGroup, WrittenDateTime = @WrittenDateTime, Company = @Company WHERE BelongingGroup = @BelongingGroup AND Login = @Login", SQLiteConnection)
                                        ' The WHERE clause matches both group and login, so a row
                                        ' belonging to another group is never changed here.
                                        AddParameter2Cmd(SQLReader, "@Login", DbType.String, 8, NeverNull(Login.ToUpper.Trim))
                                        AddParameter2Cmd(SQLReader, "@BelongingGroup", DbType.String, 8, NeverNull(CurrentGroupName.ToUpper.Trim))
                                        AddParameter2Cmd(SQLReader, "@FullName", DbType.String, 8, NeverNull(FullName))
                                        AddParameter2Cmd(SQLReader, "@Telephone", DbType.String, 8, NeverNull(Telephone))
                                        AddParameter2Cmd(SQLReader, "@Email", DbType.String, 8, NeverNull(Email))
                                        ' The timestamp is stored as an OLE Automation date number
                                        ' in UTC, which ReadUsersDatabase converts back with
                                        ' Date.FromOADate.
                                        AddParameter2Cmd(SQLReader, "@WrittenDateTime", DbType.Double, 8, Date.UtcNow.ToOADate)
                                        ' Stored in the CanEditHisGroup integer column, which
                                        ' ReadUsersDatabase reads back as non-zero meaning True.
                                        AddParameter2Cmd(SQLReader, "@CanEditHisGroup", DbType.Boolean, 2, WriteRecord)
                                        AddParameter2Cmd(SQLReader, "@Company", DbType.String, 8, NeverNull(Company))
                                        SQLReader.ExecuteNonQuery()
                                    End If
                                Else
                                    'a new user must be created
                                    SQLReader = New SQLite.SQLiteCommand("INSERT INTO Users (FullName, Telephone, Email, BelongingGroup, WrittenDateTime, Login, CanEditHisGroup, Company) VALUES (@FullName, @Telephone, @Email, @BelongingGroup, @WrittenDateTime, @Login, @CanEditHisGroup, @Company)", SQLiteConnection)
                                    ' Insert path for a login missing from a group that already
                                    ' has users; the block below repeats the same insert for a
                                    ' group with no stored users.
                                    AddParameter2Cmd(SQLReader, "@Login", DbType.String, 8, NeverNull(Login.ToUpper.Trim))
                                    AddParameter2Cmd(SQLReader, "@BelongingGroup", DbType.String, 8, NeverNull(CurrentGroupName.ToUpper.Trim))
                                    AddParameter2Cmd(SQLReader, "@FullName", DbType.String, 8, NeverNull(FullName))
                                    AddParameter2Cmd(SQLReader, "@Telephone", DbType.String, 8, NeverNull(Telephone))
                                    AddParameter2Cmd(SQLReader, "@Email", DbType.String, 8, NeverNull(Email))
                                    AddParameter2Cmd(SQLReader, "@WrittenDateTime", DbType.Double, 8, Date.UtcNow.ToOADate)
                                    AddParameter2Cmd(SQLReader, "@CanEditHisGroup", DbType.Boolean, 2, WriteRecord)
                                    AddParameter2Cmd(SQLReader, "@Company", DbType.String, 8, NeverNull(Company))
                                    SQLReader.ExecuteNonQuery()
                                End If
                            Else
                                'a new user must be created
                                SQLReader = New SQLite.SQLiteCommand("INSERT INTO Users (FullName, Telephone, Email, BelongingGroup, WrittenDateTime, Login, CanEditHisGroup, Company) VALUES (@FullName, @Telephone, @Email, @BelongingGroup, @WrittenDateTime, @Login, @CanEditHisGroup, @Company)", SQLiteConnection)
                                AddParameter2Cmd(SQLReader, "@Login", DbType.String, 8, NeverNull(Login.ToUpper.Trim))
                                AddParameter2Cmd(SQLReader, "@BelongingGroup", DbType.String, 8, NeverNull(CurrentGroupName.ToUpper.Trim))
                                AddParameter2Cmd(SQLReader, "@FullName", DbType.String, 8, NeverNull(FullName))
                                AddParameter2Cmd(SQLReader, "@Telephone", DbType.String, 8, NeverNull(Telephone))
                                AddParameter2Cmd(SQLReader, "@Email", DbType.String, 8, NeverNull(Email))
                                AddParameter2Cmd(SQLReader, "@WrittenDateTime", DbType.Double, 8, Date.UtcNow.ToOADate)
                                AddParameter2Cmd(SQLReader, "@CanEditHisGroup", DbType.Boolean, 2, WriteRecord)
                                AddParameter2Cmd(SQLReader, "@Company", DbType.String, 8, NeverNull(Company))
                                SQLReader.ExecuteNonQuery()
                            End If
                        End If
                    End If
                Next
                'delete from the database all users which were not in the file
                If IsNothing(ListOfUsers) = False Then
                    ' Third pass: every stored user of this group whose login is not in the sheet
                    ' is deleted, so removing a line from the sheet removes the user.
                    For Each User As User In ListOfUsers
                        ' ListOfUsersInTheFile holds upper-cased logins, so the stored login is
                        ' upper-cased before the lookup.
                        If User.Login.Trim <> "" AndAlso ListOfUsersInTheFile.Contains(User.Login.ToUpper.Trim) = False Then
                            SQLReader = New SQLite.SQLiteCommand("DELETE FROM Users WHERE BelongingGroup = @BelongingGroup AND Login = @Login", SQLiteConnection)
                            AddParameter2Cmd(SQLReader, "@Login", DbType.String, 8, NeverNull(User.Login.ToUpper.Trim))
                            AddParameter2Cmd(SQLReader, "@BelongingGroup", DbType.String, 8, NeverNull(CurrentGroupName.ToUpper.Trim))
                            SQLReader.ExecuteNonQuery()
                        End If
                    Next
                End If
                ' Reached only after all three passes ran without an exception.
                Return True
            Catch ex As Exception
                ' An exception here can come after some rows were already written, since each
                ' statement runs on its own.
                MsgBox("Cannot update or create users records serverdata.s3db!" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Unable to create or update users!")
                Return False
            Finally
                Try
                    ' SQLiteConnection is always assigned by this point; the Try still shields the
                    ' Finally from a Close failure.
                    SQLiteConnection.Close()
                    SQLiteConnection = Nothing
                Catch
                End Try
            End Try
        Else
            Return False
        End If
    End Function

#End Region

#Region "database"

    ''' <summary>
    ''' Creates serverdata.s3db with its Users, Groups and Settings tables and their indexes, but
    ''' only when the file does not exist. It returns True when the file is already there, without
    ''' checking its schema.
    ''' </summary>
    Public Function CreateUserDatabase() As Boolean
        Dim SQLiteConnection As SQLite.SQLiteConnection = Nothing
        ' The path comes from GetOperatingPath, so the database follows the same context and
        ' registry rules as every other file here.
        Dim locUserConnStr As String = GetOperatingPath() & "serverdata.s3db" 'change here to the active user db path
        ' An existing file is left untouched, so schema changes below never reach a database that
        ' was already created.
        If File.Exists(locUserConnStr) = False Then
            ' Opening a connection to a missing file makes SQLite create it, and the CREATE
            ' statements then run on that new file.
            Dim SQLiteConnection2 As New SQLite.SQLiteConnection
            Dim MyCommand2 As New SQLite.SQLiteCommand
            Try
                Try
                    ' A failure here shows a message and returns False; if the file was already
                    ' created, the next call skips creation because the file now exists.
                    SQLiteConnection2.ConnectionString = "Data Source=" & locUserConnStr & ";PRAGMA encoding = ""UTF-8"";New=True;Compress=True;Synchronous=Off;DateTimeFormat=JulianDay"
                    SQLiteConnection2.Open()
                    MyCommand2 = SQLiteConnection2.CreateCommand
                Catch ex As Exception
                    MsgBox("Cannot create serverdata.s3db!" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Cannot open connection!")
                    Return False
                End Try
                ' Login is UNIQUE, so the same login cannot sit in two groups, which is the rule
                ' RecordAFullGroup checks for before saving.
                MyCommand2.CommandText = "CREATE TABLE Users (RowID INTEGER PRIMARY KEY, WrittenDateTime float DEFAULT 2415020.5 NOT NULL, BelongingGroup nvarchar(100) DEFAULT '' NOT NULL, CanEditHisGroup integer DEFAULT 0 NOT NULL, Login nvarchar(100) UNIQUE DEFAULT '' NOT NULL, FullName nvarchar(500) DEFAULT '' NOT NULL, Telephone nvarchar(200) DEFAULT '' NOT NULL, Email nvarchar(200) DEFAULT '' NOT NULL, Company nvarchar(500) DEFAULT '' NOT NULL)"
                MyCommand2.ExecuteNonQuery()
                MyCommand2.CommandText = "CREATE INDEX IndexOnLogins ON Users (Login)"
                MyCommand2.ExecuteNonQuery()
                MyCommand2.CommandText = "CREATE INDEX IndexOnGroups ON Users (BelongingGroup, Login)"
                MyCommand2.ExecuteNonQuery()

                ' GroupName is UNIQUE, so inserting a duplicate name fails in
                ' AddEditOrDeleteUsersGroup and UpdateUsersDatabase. NumberOfUsers is the capacity
                ' RecordAFullGroup enforces.
                MyCommand2.CommandText = "CREATE TABLE Groups (RowID INTEGER PRIMARY KEY, GroupName nvarchar(100) UNIQUE DEFAULT '' NOT NULL, NumberOfUsers int DEFAULT 1 NOT NULL)"
                MyCommand2.ExecuteNonQuery()
                MyCommand2.CommandText = "CREATE INDEX GroupIndex ON Groups (GroupName)"
                MyCommand2.ExecuteNonQuery()

                ' Key-value store used by WriteToSettingsTable and the two GetFromSettingsTable
                ' readers; Identifier carries no UNIQUE constraint.
                MyCommand2.CommandText = "CREATE TABLE Settings (RowID INTEGER PRIMARY KEY, Identifier nvarchar(100) DEFAULT '' NOT NULL, NumericValue float DEFAULT 0 NOT NULL, TextValue nvarchar(500) DEFAULT '' NOT NULL)"
                MyCommand2.ExecuteNonQuery()

                ' The Finally below still runs after this Return and closes the connection.
                Return True

            Catch ex As Exception
                MsgBox("Cannot create serverdata.s3db!" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Unable to create database!")
                Return False
            Finally
                Try
                    SQLiteConnection.Close()
                    SQLiteConnection = Nothing
                Catch
                End Try
                Try
                    MyCommand2.Dispose()
                    SQLiteConnection2.Close()
                    SQLiteConnection2 = Nothing
                Catch
                End Try
            End Try
        End If
        ' Also reached when the file already existed, so True means "a database file is present",
        ' not "created now".
        Return True
    End Function

    ''' <summary>
    ''' Writes one setting, updating every row with that Identifier if one exists and inserting
    ''' otherwise. It returns "" on success or a message on failure.
    ''' </summary>
    Public Function WriteToSettingsTable(ByVal Identifier As String, ByVal NumericValue As Double, ByVal TextValue As String) As String
        Dim SQLiteConnection As SQLite.SQLiteConnection = Nothing
        Dim locUserConnStr As String = GetOperatingPath() & "serverdata.s3db" 'change here to the active user db path
        If File.Exists(locUserConnStr) = False Then
            Return "Database of users is not yet created!"
        End If
        Try
            SQLiteConnection = New SQLite.SQLiteConnection
            Dim MyCommand As New SQLite.SQLiteCommand
            Try
                SQLiteConnection.ConnectionString = "Data Source=" & locUserConnStr & ";PRAGMA encoding = ""UTF-8"";New=True;Compress=True;Synchronous=Off;DateTimeFormat=JulianDay"
                SQLiteConnection.Open()
                MyCommand = SQLiteConnection.CreateCommand
                '---------------------
                Dim SQLReader As New SQLite.SQLiteCommand("SELECT COUNT(*) FROM Settings WHERE Identifier = @Identifier", SQLiteConnection)
                AddParameter2Cmd(SQLReader, "@Identifier", DbType.String, 8, NeverNull(Identifier))
                ' COUNT(*) always returns one row, so ExecuteScalar never yields Nothing here.
                Dim ExistingValue As Integer = CInt(SQLReader.ExecuteScalar())
                If ExistingValue > 0 Then
                    'update
                    Dim SQLQuery As String = ""
                    ' The UPDATE sets all rows sharing the Identifier, so duplicates, if any
                    ' exist, are kept in step.
                    SQLQuery = "UPDATE Settings SET NumericValue = @NumericValue, TextValue = @TextValue WHERE Identifier = @Identifier"
                    Dim InsertCMD As New SQLite.SQLiteCommand(SQLQuery, SQLiteConnection)
                    AddParameter2Cmd(InsertCMD, "@Identifier", DbType.String, 8, NeverNull(Identifier.Trim))
                    AddParameter2Cmd(InsertCMD, "@NumericValue", DbType.Double, 8, NumericValue)
                    AddParameter2Cmd(InsertCMD, "@TextValue", DbType.String, 8, NeverNull(TextValue.Trim))
                    InsertCMD.ExecuteNonQuery()
                    Return ""
                Else
                    'insert
                    Dim SQLQuery As String = ""
                    ' Identifier and TextValue are trimmed before storage, so later lookups must
                    ' use the trimmed identifier.
                    SQLQuery = "INSERT INTO Settings (Identifier, NumericValue, TextValue) VALUES (@Identifier, @NumericValue, @TextValue)"
                    Dim InsertCMD As New SQLite.SQLiteCommand(SQLQuery, SQLiteConnection)
                    AddParameter2Cmd(InsertCMD, "@Identifier", DbType.String, 8, NeverNull(Identifier.Trim))
                    AddParameter2Cmd(InsertCMD, "@NumericValue", DbType.Double, 8, NumericValue)
                    AddParameter2Cmd(InsertCMD, "@TextValue", DbType.String, 8, NeverNull(TextValue.Trim))
                    InsertCMD.ExecuteNonQuery()
                    Return ""
                End If
            Catch ex As Exception
                ' Any failure after the connection is created, including a failed query, is
                ' reported with this connection message.
                Return "Cannot connect to serverdata.s3db! You may need to delete the file and restore it from serverdata.bak"
            End Try
        Catch ex As Exception
            ' Reached only by failures outside the inner Try, such as creating the connection
            ' object.
            Return "Cannot add, edit or delete group in database serverdata.s3db!"
        Finally
            Try
                SQLiteConnection.Close()
                SQLiteConnection = Nothing
            Catch
            End Try
        End Try
    End Function
    ''' <summary>
    ''' Returns the TextValue of the first row matching the trimmed Identifier, or Nothing.
    ''' ErrorMessage stays "" when the row is simply absent and is filled when the database is
    ''' missing or unreadable.
    ''' </summary>
    Public Function GetTextFromSettingsTable(ByVal Identifier As String, Optional ByRef ErrorMessage As String = "") As String
        ' Cleared first, so a caller that reuses a variable does not see a stale message.
        ErrorMessage = ""
        Dim SQLiteConnection As SQLite.SQLiteConnection = Nothing
        Dim locUserConnStr As String = GetOperatingPath() & "serverdata.s3db" 'change here to the active user db path
        If File.Exists(locUserConnStr) = False Then
            ErrorMessage = "Database of users is not yet created!"
            Return Nothing
        End If
        Try
            SQLiteConnection = New SQLite.SQLiteConnection
            Dim MyCommand As New SQLite.SQLiteCommand
            Try
                SQLiteConnection.ConnectionString = "Data Source=" & locUserConnStr & ";PRAGMA encoding = ""UTF-8"";New=True;Compress=True;Synchronous=Off;DateTimeFormat=JulianDay"
                SQLiteConnection.Open()
                MyCommand = SQLiteConnection.CreateCommand
                '---------------------
                Dim SQLQuery As String = ""
                SQLQuery = "SELECT TextValue FROM Settings WHERE Identifier = @Identifier"
                Dim SelectCMD As New SQLite.SQLiteCommand(SQLQuery, SQLiteConnection)
                AddParameter2Cmd(SelectCMD, "@Identifier", DbType.String, 8, NeverNull(Identifier.Trim))
                ' ExecuteScalar returns Nothing when no row matches, which is passed straight on
                ' as the "not set" result.
                Dim Data As Object = SelectCMD.ExecuteScalar()
                If IsNothing(Data) Then
                    Return Nothing
                Else
                    Return Data
                End If
            Catch ex As Exception
                ErrorMessage = "Cannot connect to serverdata.s3db! You may need to delete the file and restore it from serverdata.bak"
                Return Nothing
            End Try
        Catch ex As Exception
            ErrorMessage = "Cannot add, edit or delete group in database serverdata.s3db!"
            Return Nothing
        Finally
            Try
                SQLiteConnection.Close()
                SQLiteConnection = Nothing
            Catch
            End Try
        End Try
    End Function
    ''' <summary>
    ''' Numeric counterpart of GetTextFromSettingsTable, returning the NumericValue of the first
    ''' matching row. Because the return type is Double, every Nothing below becomes 0, so a missing
    ''' setting, a missing database and an error all return 0 and only ErrorMessage tells them
    ''' apart.
    ''' </summary>
    Public Function GetNumberFromSettingsTable(ByVal Identifier As String, ByRef ErrorMessage As String) As Double
        ErrorMessage = ""
        Dim SQLiteConnection As SQLite.SQLiteConnection = Nothing
        Dim locUserConnStr As String = GetOperatingPath() & "serverdata.s3db" 'change here to the active user db path
        If File.Exists(locUserConnStr) = False Then
            ErrorMessage = "Database of users is not yet created!"
            ' Nothing converted to Double is 0.
            Return Nothing
        End If
        Try
            SQLiteConnection = New SQLite.SQLiteConnection
            Dim MyCommand As New SQLite.SQLiteCommand
            Try
                SQLiteConnection.ConnectionString = "Data Source=" & locUserConnStr & ";PRAGMA encoding = ""UTF-8"";New=True;Compress=True;Synchronous=Off;DateTimeFormat=JulianDay"
                SQLiteConnection.Open()
                MyCommand = SQLiteConnection.CreateCommand
                '---------------------
                Dim SQLQuery As String = ""
                SQLQuery = "SELECT NumericValue FROM Settings WHERE Identifier = @Identifier"
                Dim SelectCMD As New SQLite.SQLiteCommand(SQLQuery, SQLiteConnection)
                AddParameter2Cmd(SelectCMD, "@Identifier", DbType.String, 8, NeverNull(Identifier.Trim))
                Dim Data As Object = SelectCMD.ExecuteScalar()
                If IsNothing(Data) Then
                    Return Nothing
                Else
                    ' CDbl converts the scalar; with a REAL column the value arrives as a Double.
                    Return CDbl(Data)
                End If
            Catch ex As Exception
                ErrorMessage = "Cannot connect to serverdata.s3db! You may need to delete the file and restore it from serverdata.bak"
                Return Nothing
            End Try
        Catch ex As Exception
            ErrorMessage = "Cannot add, edit or delete group in database serverdata.s3db!"
            Return Nothing
        Finally
            Try
                SQLiteConnection.Close()
                SQLiteConnection = Nothing
            Catch
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Adds, renames or deletes a group, depending on Delete and OldGroup, and keeps the users'
    ''' BelongingGroup in step. All names are upper-cased first, matching how groups are stored
    ''' elsewhere. It returns False after a message box on failure.
    ''' </summary>
    Public Function AddEditOrDeleteUsersGroup(ByVal PassedGroup As String, ByVal NumberOfUsers As Integer, ByVal OldGroup As String, ByVal Delete As Boolean) As Boolean
        Dim SQLiteConnection As SQLite.SQLiteConnection = Nothing
        Dim locUserConnStr As String = GetOperatingPath() & "serverdata.s3db" 'change here to the active user db path
        ' Upper-casing here makes "sales" and "SALES" the same group in every query below.
        PassedGroup = PassedGroup.ToUpper.Trim
        OldGroup = OldGroup.ToUpper.Trim
        If File.Exists(locUserConnStr) = False Then
            MsgBox("Database of users is not yet created!", MsgBoxStyle.Exclamation, "Missing database!")
            Return False
        End If
        Try
            SQLiteConnection = New SQLite.SQLiteConnection
            Dim MyCommand As New SQLite.SQLiteCommand
            Try
                SQLiteConnection.ConnectionString = "Data Source=" & locUserConnStr & ";PRAGMA encoding = ""UTF-8"";New=True;Compress=True;Synchronous=Off;DateTimeFormat=JulianDay"
                SQLiteConnection.Open()
            Catch ex As Exception
                MsgBox("Cannot connect to serverdata.s3db!" & vbCrLf & "You may need to delete the file and restore it from serverdata.bak" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Cannot open connection!")
                Return False
            End Try
            '---------------------
            If Delete = True Then
                ' Delete removes the group row and then every user that belongs to it, so deleting
                ' a group also deletes its users.
                Dim SQLQuery As String = ""
                SQLQuery = "DELETE FROM Groups WHERE GroupName = @GroupName"
                Dim DeleteCMD As New SQLite.SQLiteCommand(SQLQuery, SQLiteConnection)
                AddParameter2Cmd(DeleteCMD, "@GroupName", DbType.String, 8, NeverNull(PassedGroup))
                DeleteCMD.ExecuteNonQuery()
                'delete all users
                SQLQuery = "DELETE FROM Users WHERE BelongingGroup = @BelongingGroup"
                ' Uses the same upper-cased name as the Groups delete above, so both statements
                ' target the same group.
                Dim DeleteCMD2 As New SQLite.SQLiteCommand(SQLQuery, SQLiteConnection)
                AddParameter2Cmd(DeleteCMD2, "@BelongingGroup", DbType.String, 8, NeverNull(PassedGroup))
                DeleteCMD2.ExecuteNonQuery()
            Else
                ' A non-blank OldGroup selects the rename-or-resize path; a blank one inserts a
                ' new group.
                If OldGroup <> "" Then
                    'update
                    Dim SQLQuery As String = ""
                    ' Renaming to a name already used by another group breaks the UNIQUE
                    ' constraint, and the Catch reports it.
                    SQLQuery = "UPDATE Groups SET GroupName = @GroupName, NumberOfUsers = @NumberOfUsers WHERE GroupName = @OldGroup"
                    Dim UpdateCMD As New SQLite.SQLiteCommand(SQLQuery, SQLiteConnection)
                    AddParameter2Cmd(UpdateCMD, "@GroupName", DbType.String, 8, NeverNull(PassedGroup))
                    AddParameter2Cmd(UpdateCMD, "@OldGroup", DbType.String, 8, NeverNull(OldGroup))
                    AddParameter2Cmd(UpdateCMD, "@NumberOfUsers", DbType.Int32, 4, NumberOfUsers)
                    UpdateCMD.ExecuteNonQuery()
                    '-------------
                    SQLQuery = "UPDATE Users SET BelongingGroup = @NewGroup WHERE BelongingGroup = @OldGroup"
                    ' Users are moved to the new name right after the group row, so no user is
                    ' left pointing to the old name; when the name is unchanged, this statement
                    ' rewrites the same value.
                    Dim UpdateCMD2 As New SQLite.SQLiteCommand(SQLQuery, SQLiteConnection)
                    AddParameter2Cmd(UpdateCMD2, "@NewGroup", DbType.String, 8, NeverNull(PassedGroup))
                    AddParameter2Cmd(UpdateCMD2, "@OldGroup", DbType.String, 8, NeverNull(OldGroup))
                    UpdateCMD2.ExecuteNonQuery()
                Else
                    'insert
                    Dim SQLQuery As String = ""
                    ' NumberOfUsers becomes the capacity RecordAFullGroup checks against.
                    SQLQuery = "INSERT INTO Groups (GroupName, NumberOfUsers) VALUES (@GroupName, @NumberOfUsers)"
                    Dim InsertCMD As New SQLite.SQLiteCommand(SQLQuery, SQLiteConnection)
                    AddParameter2Cmd(InsertCMD, "@GroupName", DbType.String, 8, NeverNull(PassedGroup))
                    AddParameter2Cmd(InsertCMD, "@NumberOfUsers", DbType.Int32, 4, NumberOfUsers)
                    InsertCMD.ExecuteNonQuery()
                End If
            End If
        Catch ex As Exception
            ' A failed second statement leaves the first one applied, since the statements are not
            ' grouped into one transaction.
            MsgBox("Cannot add, edit or delete group in database serverdata.s3db!" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Unable to create, edit or delete group!")
            Return False
        Finally
            Try
                SQLiteConnection.Close()
                SQLiteConnection = Nothing
            Catch
            End Try
        End Try
        ' Reached only when no exception occurred.
        Return True
    End Function

    ''' <summary>
    ''' One row of the Groups table as returned by GetGroupsList; MaxNumberOfUsers holds the
    ''' NumberOfUsers column.
    ''' </summary>
    Public Structure Group
        Public GroupName As String
        Public MaxNumberOfUsers As Integer
    End Structure

    ''' <summary>
    ''' One row of the Users table as built by ReadUsersDatabase, with BelongingGroup and Login
    ''' upper-cased and text fields trimmed.
    ''' </summary>
    Public Structure User
        Public RowID As Long
        ''' <summary>
        ''' Converted from the stored OLE Automation number, which writers here fill with a UTC
        ''' time.
        ''' </summary>
        Public WrittenDateTime As Date
        Public BelongingGroup As String
        Public FullName As String
        Public Login As String
        Public Telephone As String
        Public Email As String
        ''' <summary>
        ''' True for any non-zero CanEditHisGroup value.
        ''' </summary>
        Public CanEdit As Boolean
        Public Company As String
        ''' <summary>
        ''' Not set by any member of this module.
        ''' </summary>
        Public NoLongerExist As Boolean
    End Structure

    ''' <summary>
    ''' Reads every row of the Groups table into a list in the order SQLite returns them. It returns
    ''' Nothing after a message box when the database is missing or unreadable, so callers must
    ''' check for Nothing rather than for an empty list.
    ''' </summary>
    Public Function GetGroupsList() As List(Of Group)
        Dim SQLiteConnection As SQLite.SQLiteConnection = Nothing
        Dim locUserConnStr As String = GetOperatingPath() & "serverdata.s3db" 'change here to the active user db path
        If File.Exists(locUserConnStr) = False Then
            MsgBox("Database of users is not yet created!", MsgBoxStyle.Exclamation, "Missing database!")
            Return Nothing
        End If
        Try
            SQLiteConnection = New SQLite.SQLiteConnection
            Dim SQLReader As New SQLite.SQLiteCommand
            Try
                SQLiteConnection.ConnectionString = "Data Source=" & locUserConnStr & ";PRAGMA encoding = ""UTF-8"";New=True;Compress=True;Synchronous=Off;DateTimeFormat=JulianDay"
                SQLiteConnection.Open()
                SQLiteConnection.CreateCommand()
            Catch ex As Exception
                MsgBox("Cannot connect to serverdata.s3db!" & vbCrLf & "You may need to delete the file and restore it from serverdata.bak" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Cannot open connection!")
                Return Nothing
            End Try
            '===========================
            Dim SQLQuery As String = ""
            ' No ORDER BY, so the list order is whatever SQLite returns.
            SQLQuery = "SELECT GroupName, NumberOfUsers FROM Groups"
            SQLReader = New SQLite.SQLiteCommand(SQLQuery, SQLiteConnection)
            Dim da As New SQLite.SQLiteDataAdapter(SQLReader)
            Dim dt As New DataTable
            da.Fill(dt)
            Dim Result As New List(Of Group)
            For Each RecordFromTable As DataRow In dt.Rows
                ' Both columns are declared NOT NULL, so the implicit conversions from the DataRow
                ' values do not meet DBNull.
                Dim GroupName As String = RecordFromTable(0)
                Dim MaxNumberOfUsers As Integer = RecordFromTable(1)
                Dim OneLine As Group = Nothing
                OneLine.GroupName = GroupName
                OneLine.MaxNumberOfUsers = MaxNumberOfUsers
                Result.Add(OneLine)
            Next
            ' An empty Groups table gives an empty list, not Nothing.
            Return Result
        Catch ex As Exception
            MsgBox("Cannot get groups list from database serverdata.s3db!" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Unable to read groups list!")
            Return Nothing
        Finally
            Try
                SQLiteConnection.Close()
                SQLiteConnection = Nothing
            Catch
            End Try
        End Try
    End Function
    ''' <summary>
    ''' Builds a named, typed parameter on cmd and appends it, so every query in this module passes
    ''' values as parameters rather than by string concatenation. Only the name, DbType and value
    ''' are set on the parameter.
    ''' </summary>
    Private Sub AddParameter2Cmd(ByVal cmd As SQLite.SQLiteCommand, ByVal ParameterName As String, ByVal ParameterType As DbType, ByVal ParameterSize As Integer, ByRef Value As Object)
        Dim locParam As System.Data.Common.DbParameter
        locParam = cmd.CreateParameter
        locParam.ParameterName = ParameterName
        locParam.DbType = ParameterType
        ' The value is assigned as given; callers wrap strings in NeverNull so a Nothing string
        ' becomes "" for the NOT NULL columns.
        locParam.Value = Value
        cmd.Parameters.Add(locParam)
    End Sub


    ''' <summary>
    ''' Replaces the whole user base with an imported list: it empties Users and Groups, inserts up
    ''' to TheMaximumNumberOfUsers users, then rebuilds Groups with each group's capacity set to the
    ''' number of users saved in it. It returns "" on success or a message on failure.
    ''' </summary>
    Public Function UpdateUsersDatabase(ByVal ListOfUsersAfFileImage As Dictionary(Of String, UserData), ByVal TheMaximumNumberOfUsers As Integer) As String
        Dim SQLiteConnection As SQLite.SQLiteConnection = Nothing
        Dim locUserConnStr As String = GetOperatingPath() & "serverdata.s3db" 'change here to the active user db path
        ' Unlike the reader methods, this returns the message as a string and shows no message
        ' box.
        If File.Exists(locUserConnStr) = False Then
            Return "Database of users is not yet created!"
        End If
        Try
            SQLiteConnection = New SQLite.SQLiteConnection
            Dim MyCommand As New SQLite.SQLiteCommand
            Try
                SQLiteConnection.ConnectionString = "Data Source=" & locUserConnStr & ";PRAGMA encoding = ""UTF-8"";New=True;Compress=True;Synchronous=Off;DateTimeFormat=JulianDay"
                SQLiteConnection.Open()
            Catch ex As Exception
                Return "Cannot connect to serverdata.s3db! You may need to delete the file and restore it from serverdata.bak"
            End Try
            '-----------------------
            'delete everything for now
            Dim DeleteAll As New SQLite.SQLiteCommand("DELETE FROM Users", SQLiteConnection)
            ' Every user and group is removed before anything is inserted, so existing edit
            ' rights, group capacities and groups without imported users are lost.
            DeleteAll.ExecuteNonQuery()
            DeleteAll = New SQLite.SQLiteCommand("DELETE FROM Groups", SQLiteConnection)
            DeleteAll.ExecuteNonQuery()
            'record the ones from the list
            Dim NumberOfUsersSaved As Integer = 0
            ' Keeps only the users actually inserted, so the group counts below ignore entries cut
            ' off by the limit.
            Dim ListOfUsersThatWereSaved As New Dictionary(Of String, UserData)
            For Each Record As KeyValuePair(Of String, UserData) In ListOfUsersAfFileImage
                ' A limit of 0 or less means no limit. Example: with a limit of 50 and 60 entries,
                ' the first 50 in iteration order are inserted and the rest are skipped.
                If TheMaximumNumberOfUsers > 0 AndAlso NumberOfUsersSaved >= TheMaximumNumberOfUsers Then Exit For 'ensure we do not add more than the license allow
                ' A fresh command per user keeps each parameter set separate.
                Dim SQLReader As New SQLite.SQLiteCommand("INSERT INTO Users (FullName, Telephone, Email, BelongingGroup, WrittenDateTime, Login, CanEditHisGroup, Company) VALUES (@FullName, @Telephone, @Email, @BelongingGroup, @WrittenDateTime, @Login, @CanEditHisGroup, @Company)", SQLiteConnection)
                ' Keys are stored upper-cased, so the UNIQUE Login column treats IDs differing
                ' only in case as the same login.
                AddParameter2Cmd(SQLReader, "@Login", DbType.String, 8, NeverNull(Record.Value.ID.ToUpper.Trim))
                ' Group is upper-cased like every other stored group name; GetUsersInfo supplies
                ' "Generic Group" when no Group column was mapped.
                AddParameter2Cmd(SQLReader, "@BelongingGroup", DbType.String, 8, NeverNull(Record.Value.Group.ToUpper.Trim))
                AddParameter2Cmd(SQLReader, "@FullName", DbType.String, 8, NeverNull(Record.Value.Name))
                AddParameter2Cmd(SQLReader, "@Telephone", DbType.String, 8, NeverNull(Record.Value.Telephone))
                AddParameter2Cmd(SQLReader, "@Email", DbType.String, 8, NeverNull(Record.Value.Email))
                AddParameter2Cmd(SQLReader, "@WrittenDateTime", DbType.Double, 8, Date.UtcNow.ToOADate)
                ' Imported users never get edit rights; those can only be granted by saving a
                ' group sheet through RecordAFullGroup.
                AddParameter2Cmd(SQLReader, "@CanEditHisGroup", DbType.Boolean, 2, False)
                AddParameter2Cmd(SQLReader, "@Company", DbType.String, 8, NeverNull(Record.Value.Company))
                SQLReader.ExecuteNonQuery()
                'keep note of the line we went through
                ListOfUsersThatWereSaved.Add(Record.Key, Record.Value)
                ' Counted after a successful insert, so the limit test compares against rows
                ' actually written.
                NumberOfUsersSaved += 1
            Next
            'now count one user per group
            'first get the list of group
            Dim ListOfGroupsWithUser As New List(Of String)
            ' Collects each distinct non-blank group name once, upper-cased, so "Sales" and "SALES
            ' " count as one group.
            For Each Record As KeyValuePair(Of String, UserData) In ListOfUsersThatWereSaved
                ' Users whose group is blank are saved to Users, but no Groups row is created for
                ' them.
                If Record.Value.Group.Trim <> "" AndAlso ListOfGroupsWithUser.Contains(Record.Value.Group.ToUpper.Trim) = False Then
                    ListOfGroupsWithUser.Add(Record.Value.Group.ToUpper.Trim)
                End If
            Next
            'then count the number of users per group
            For Each GroupName As String In ListOfGroupsWithUser
                ' Example: three saved users in "SALES" and one in "HR" give two group rows with
                ' NumberOfUsers 3 and 1, so each group starts exactly full.
                Dim NumberOfUsersInGroup As Integer = 0
                For Each Record As KeyValuePair(Of String, UserData) In ListOfUsersThatWereSaved
                    ' Uses the same upper-case and trim as the name collection above, so every
                    ' collected name counts at least one user.
                    If Record.Value.Group.ToUpper.Trim = GroupName Then NumberOfUsersInGroup += 1
                Next
                Dim SQLReader As SQLite.SQLiteCommand = New SQLite.SQLiteCommand("INSERT INTO Groups (GroupName, NumberOfUsers) VALUES (@GroupName, @NumberOfUsers)", SQLiteConnection)
                AddParameter2Cmd(SQLReader, "@GroupName", DbType.String, 8, NeverNull(GroupName))
                AddParameter2Cmd(SQLReader, "@NumberOfUsers", DbType.Int32, 4, NumberOfUsersInGroup)
                SQLReader.ExecuteNonQuery()
            Next
            '----------------------
            'Compact the database
            Dim SQLCompact As New SQLite.SQLiteCommand("VACUUM", SQLiteConnection)
            ' VACUUM rewrites the database file to reclaim the space freed by the mass deletes
            ' above.
            SQLCompact.ExecuteNonQuery()
            '----------------------------------
            Return ""
        Catch ex As Exception
            ' Any failure after the deletes leaves the tables as far as the loop had got.
            Return "Cannot read from serverdata.s3db! " & ex.Message
        Finally
            Try
                SQLiteConnection.Close()
                SQLiteConnection = Nothing
            Catch
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Turns a Nothing string into "" so values written to the NOT NULL text columns are never
    ''' null.
    ''' </summary>
    Private Function NeverNull(ByVal Data As String) As String
        If IsNothing(Data) Then Return "" Else Return Data
    End Function

    ''' <summary>
    ''' Loads users grouped by BelongingGroup into a dictionary keyed by the group name as stored,
    ''' each list holding that group's users. RestrictToGroup limits the query to one exactly
    ''' matching group. It returns Nothing after a message box on failure, and an empty dictionary
    ''' when no rows match.
    ''' </summary>
    Public Function ReadUsersDatabase(Optional ByVal RestrictToGroup As String = "") As Dictionary(Of String, List(Of User))
        Dim SQLiteConnection As SQLite.SQLiteConnection = Nothing
        Dim locUserConnStr As String = GetOperatingPath() & "serverdata.s3db" 'change here to the active user db path
        If File.Exists(locUserConnStr) = False Then
            MsgBox("Database of users is not yet created!", MsgBoxStyle.Exclamation, "Missing database!")
            Return Nothing
        End If
        Try
            SQLiteConnection = New SQLite.SQLiteConnection
            Dim SQLReader As New SQLite.SQLiteCommand
            Try
                SQLiteConnection.ConnectionString = "Data Source=" & locUserConnStr & ";PRAGMA encoding = ""UTF-8"";New=True;Compress=True;Synchronous=Off;DateTimeFormat=JulianDay"
                SQLiteConnection.Open()
            Catch ex As Exception
                MsgBox("Cannot connect to serverdata.s3db!" & vbCrLf & "You may need to delete the file and restore it from serverdata.bak" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Cannot open connection!")
                Return Nothing
            End Try
            '===========================
            Dim SQLQuery As String = ""
            ' The filter compares the stored text exactly, so callers should pass the upper-cased
            ' name the writers store.
            If RestrictToGroup <> "" Then
                SQLQuery = "SELECT BelongingGroup, Login, FullName, Telephone, Email, WrittenDateTime, RowID, CanEditHisGroup, Company FROM Users WHERE BelongingGroup = @BelongingGroup"
            Else
                ' The ORDER BY is needed by the grouping loop below, which starts a new list
                ' whenever the group name changes.
                SQLQuery = "SELECT BelongingGroup, Login, FullName, Telephone, Email, WrittenDateTime, RowID, CanEditHisGroup, Company FROM Users ORDER BY BelongingGroup"
            End If
            SQLReader = New SQLite.SQLiteCommand(SQLQuery, SQLiteConnection)
            ' Added for both query forms; the unfiltered query simply has no placeholder that uses
            ' it.
            AddParameter2Cmd(SQLReader, "@BelongingGroup", DbType.String, 8, NeverNull(RestrictToGroup.Trim))
            Dim da As New SQLite.SQLiteDataAdapter(SQLReader)
            Dim dt As New DataTable
            da.Fill(dt)
            Dim Result As New Dictionary(Of String, List(Of User))
            ' One working list reused for every group; it is cloned into the dictionary before
            ' being cleared.
            Dim ListOfUsers As New List(Of User)
            ' Starts as "", so the first row always counts as a group change.
            Dim CurrentGroup As String = ""
            For Each RecordFromTable As DataRow In dt.Rows
                Dim BelongingGroup As String = RecordFromTable(0)
                ' Example: rows HR, HR, SALES give one HR list of two users when SALES appears,
                ' and the SALES list is flushed after the loop.
                If CurrentGroup <> BelongingGroup Then
                    ' Rows whose group is "" never produce a dictionary entry: their group name is
                    ' "", so the flush condition fails and they are discarded at the next change
                    ' or left out at the end.
                    If ListOfUsers.Count > 0 AndAlso CurrentGroup <> "" Then
                        ' The clone is required because ListOfUsers is cleared next; storing the
                        ' same list object would empty the saved entry.
                        Result.Add(CurrentGroup, CloneListOfUsers(ListOfUsers))
                        ListOfUsers.Clear()
                    End If
                    CurrentGroup = BelongingGroup
                End If
                Dim Login As String = RecordFromTable(1)
                Dim FullName As String = RecordFromTable(2)
                Dim Telephone As String = RecordFromTable(3)
                Dim Email As String = RecordFromTable(4)
                ' Stored as a float; Date.FromOADate below turns it back into a Date.
                Dim WrittenDateTime As Double = RecordFromTable(5)
                Dim RowID As Long = RecordFromTable(6)
                Dim CanEdit As Integer = RecordFromTable(7)
                Dim Company As String = RecordFromTable(8)
                Dim OneLine As User = Nothing
                ' The dictionary key keeps the raw stored text, while the User copy is upper-cased
                ' and trimmed.
                OneLine.BelongingGroup = BelongingGroup.ToUpper.Trim
                OneLine.Login = Login.ToUpper.Trim
                OneLine.FullName = FullName.Trim
                OneLine.Telephone = Telephone.Trim
                OneLine.Email = Email.Trim
                OneLine.WrittenDateTime = Date.FromOADate(WrittenDateTime)
                OneLine.RowID = RowID
                ' Any non-zero stored value maps to True, e.g. 1 or -1, and 0 maps to False.
                OneLine.CanEdit = CBool(If(CanEdit = 0, 0, 1))
                OneLine.Company = Company
                ListOfUsers.Add(OneLine)
            Next
            ' Flushes the last group, which no later change of group name would otherwise save.
            If ListOfUsers.Count > 0 AndAlso CurrentGroup <> "" Then
                Result.Add(CurrentGroup, CloneListOfUsers(ListOfUsers))
                ListOfUsers.Clear()
            End If
            ' A group name that appeared in two separate runs would make Result.Add throw on the
            ' duplicate key; the ORDER BY and the single-group filter keep each group in one run.
            Return Result
        Catch ex As Exception
            MsgBox("Cannot read from serverdata.s3db!" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Unable to read from database!")
            Return Nothing
        Finally
            Try
                SQLiteConnection.Close()
                SQLiteConnection = Nothing
            Catch
            End Try
        End Try
    End Function
    ''' <summary>
    ''' Copies the items into a new list; User is a Structure, so each entry is copied by value and
    ''' the result shares nothing with the source list.
    ''' </summary>
    Private Function CloneListOfUsers(ByVal List As List(Of User)) As List(Of User)
        Dim Result As New List(Of User)
        For Each User As User In List
            Result.Add(User)
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Counts the users stored under one group, ignoring rows with an empty login. It returns 0
    ''' after a message box when the database is missing or the query fails, so 0 alone does not
    ''' mean an empty group.
    ''' </summary>
    Public Function GetNumberOfUserForGroup(ByVal Group As String) As Integer
        Dim SQLiteConnection As SQLite.SQLiteConnection = Nothing
        Dim locUserConnStr As String = GetOperatingPath() & "serverdata.s3db" 'change here to the active user db path
        If File.Exists(locUserConnStr) = False Then
            MsgBox("Database of users is not yet created!", MsgBoxStyle.Exclamation, "Missing database!")
            Return 0
        End If
        Try
            SQLiteConnection = New SQLite.SQLiteConnection
            Dim SQLReader As New SQLite.SQLiteCommand
            Try
                SQLiteConnection.ConnectionString = "Data Source=" & locUserConnStr & ";PRAGMA encoding = ""UTF-8"";New=True;Compress=True;Synchronous=Off;DateTimeFormat=JulianDay"
                SQLiteConnection.Open()
            Catch ex As Exception
                MsgBox("Cannot connect to serverdata.s3db!" & vbCrLf & "You may need to delete the file and restore it from serverdata.bak" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Cannot open connection!")
                Return 0
            End Try
            '===========================
            SQLReader = New SQLite.SQLiteCommand("SELECT COUNT(*) FROM Users WHERE BelongingGroup = @BelongingGroup AND Login <> ''", SQLiteConnection)
            ' Only trimmed, not upper-cased, so the caller must pass the name in the stored
            ' upper-case form.
            AddParameter2Cmd(SQLReader, "@BelongingGroup", DbType.String, 8, NeverNull(Group.Trim))
            ' COUNT(*) always yields one row, so CInt never receives Nothing here.
            Return CInt(SQLReader.ExecuteScalar())
        Catch ex As Exception
            MsgBox("Cannot read from serverdata.s3db!" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Unable to count users in a group!")
            Return 0
        Finally
            Try
                SQLiteConnection.Close()
                SQLiteConnection = Nothing
            Catch
            End Try
        End Try
    End Function
    ''' <summary>
    ''' Returns the SHA-1 hash of a file's bytes as upper-case hex with no separators, 40 characters
    ''' long. A missing or locked file throws out of this function.
    ''' </summary>
    Public Function GetChecksum(ByVal FileName As String) As String
        ' The Using block closes the file stream even if hashing throws.
        Using stream As FileStream = File.OpenRead(FileName)
            Dim sha As New System.Security.Cryptography.SHA1Managed()
            ' BitConverter.ToString gives pairs such as "AB-01"; removing the dashes gives "AB01".
            Return BitConverter.ToString(sha.ComputeHash(stream)).Replace("-", String.Empty)
        End Using
    End Function

#End Region


End Module
