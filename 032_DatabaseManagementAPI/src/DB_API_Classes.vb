' Holds the shared data shapes and helpers of a database API: subtotal and column filter settings,
' user-defined field values, a notification relay, a settings record and a row-id/name/file-name
' record. A FreeField is tied to its Column by rowIDInNames, which is looked up lazily in the
' column list kept by DB_API.DB_APIShared for the same file name. The column's UseWhat kind then
' decides which typed view of the raw value returns data. The Shared helpers on Settings build SQL
' text for inserting and updating rows in XTendedFieldNames and XtendedFieldValues, leaving named
' parameters for the caller to bind. They also convert between OLE Automation dates and Julian
' days, map dictionary keys and values in both directions, and append timestamped lines to a daily
' log file. Many of them catch their own exceptions, report them through Utility.MyError and
' return a fallback value instead of throwing.
Imports NLog
Imports QDAPI
Imports MelneRia

Public Class SubTotal
    Public Rows As Integer
    Public SortingName As String
    Public IsPrim As Boolean
    Public SheetRow As Integer
End Class
Public Class ColumnFilter
    Public Filter1 As String
    Public FilterFrom As String
    Public FilterTo As String
    Public Col As Column
    Public Ordering As String = ""
    Public UsePrimSubTotals As Boolean = False
    Public UseSecSubTotals As Boolean = False
End Class


''' <summary>
''' One stored value of a user-defined field: id is its RowID in XtendedFieldValues and stays 0
''' until saved, rowIDInNames points at the RowID of the column definition, and data holds the raw
''' value that NumericValue, TextValue and Anydocument read according to the column's kind.
''' </summary>
Public Class FreeField
    Public id As Integer
    Public Guid As String
    Public ParentGUID As String
    Public rowIDInNames As Integer
    Public belongsToID As Integer
    Public data As New Object
    Public formulaValue As String = ""
    Private filename As String
    Private isNewValue As Boolean = True
    Private hasChangedValue As Boolean = False
    Private col As Column
    Private Shared logger As Logger = LogManager.GetCurrentClassLogger
    ''' <summary>
    ''' filename keys DB_API.DB_APIShared when Column is resolved, so it must name a file whose
    ''' shared API instance holds the column list; data starts as an empty string rather than
    ''' Nothing.
    ''' </summary>
    Public Sub New(ByVal filename As String)
        Me.data = ""

        Me.filename = filename
    End Sub
    ''' <summary>
    ''' A zero id marks a value not yet written, which calls for GetFreeFieldInsertCommandText;
    ''' GetFreeFieldUpdateCommandText locates the row by id instead.
    ''' </summary>
    Public ReadOnly Property IsNew() As Boolean
        Get
            Return Me.id = 0
        End Get
    End Property
    Public Property HasChanged As Boolean
        Get
            Return hasChangedValue
        End Get
        Set(value As Boolean)
            hasChangedValue = value
        End Set
    End Property
    ''' <summary>
    ''' Reads the kind through Column with no null check, so it relies on a matching column having
    ''' been found; NumericValue and TextValue call it inside their Try blocks, Anydocument does
    ''' not.
    ''' </summary>
    Public ReadOnly Property UseWhatC As UseWhat
        Get
            Return Me.Column.UseWhatEnum
        End Get
    End Property
    Public ReadOnly Property Column As Column
        Get
            Try
                ' The resolved column is cached, but a lookup that finds nothing leaves col as
                ' Nothing, so the search runs again on the next read.
                If Not Me.col Is Nothing Then
                    Return Me.col
                Else
                    ' Linear search of the shared column list for the first column whose RowID
                    ' equals rowIDInNames.
                    Dim lc = From col In DB_API.DB_APIShared(filename).LstColumns Where col.RowID = Me.rowIDInNames
                    Dim dn As IEnumerable(Of Column) = lc.Select(Function(col) col)
                    Me.col = dn.FirstOrDefault
                End If
            Catch ex As Exception
                Utility.MyError(ex, False)
            End Try
            Return Me.col
        End Get

    End Property
    Public ReadOnly Property NumericValue As Double
        Get
            Try
                ' Only the real, formula and datum kinds count as numeric; any other kind falls
                ' through to the final return of 0.
                If Me.UseWhatC = UseWhat.real OrElse Me.UseWhatC = UseWhat.formula OrElse Me.UseWhatC = UseWhat.datum Then

                    If Not Me.data Is Nothing Then
                        Try
                            ' A boxed Double is returned as is. Anything else is parsed from its
                            ' string form using the current culture, so data "2.5" gives 2.5 where
                            ' the decimal separator is a dot, and text that does not parse gives
                            ' 0.
                            If TypeOf Me.data Is Double Then
                                Return CType(Me.data, Double)
                            End If
                            Dim val As Double
                            If Double.TryParse(Me.data.ToString, val) Then
                                Return val
                            End If

                        Catch ex As Exception
                            Utility.MyError(ex, False)
                        End Try
                        Return 0

                    Else
                        Return 0
                    End If
                End If

            Catch ex As Exception
                Utility.MyError(ex, False)
            End Try
            Return 0
        End Get

    End Property
    Public ReadOnly Property TextValue As String
        Get
            Try
                ' Text comes back only for the text kind and only when data really is a String, so
                ' a number stored under a text column reads as empty.
                If Me.UseWhatC = UseWhat.text Then
                    If Me.data Is Nothing Then
                        Return ""
                    Else
                        If TypeOf Me.data Is String Then
                            Return CType(Me.data, String)
                        Else
                            Return ""
                        End If
                    End If
                End If
            Catch ex As Exception
                Utility.MyError(ex, False)
                ' An exception yields Nothing here, unlike the empty string returned by the other
                ' fallbacks.
                Return Nothing
            End Try
            Return ""
        End Get

    End Property
    Public ReadOnly Property Anydocument As String
        Get
            ' CStr converts whatever data holds; every other kind gets an empty string.
            If Me.UseWhatC = UseWhat.anyfile Then
                Return CStr(Me.data)
            Else
                Return ""
            End If
        End Get

    End Property

End Class

''' <summary>
''' A single shared instance relays caption and body pairs to whoever handles NotifyTrigger, so
''' senders and listeners must both use sharedMessage to meet on the same object.
''' </summary>
Public Class Messenger
    Public Shared sharedMessage As New Messenger
    Private Shared logger As Logger = LogManager.GetCurrentClassLogger
    Public Delegate Sub NotifyHandler(ByVal sender As Object, ByVal st As NotifyMessArgs)
    Public Event NotifyTrigger As NotifyHandler
    Public Sub NotifyMessage(caption As Object, message As Object)
        Try
            Dim messobj As New NotifyMessArgs(caption, message)
            ' The sender is always Nothing. With no subscribers RaiseEvent does nothing, and an
            ' exception thrown by a handler is caught and logged here rather than reaching the
            ' caller.
            RaiseEvent NotifyTrigger(Nothing, messobj)
        Catch ex As Exception
            Utility.MyError(ex, False)
        End Try

    End Sub
End Class

Public Class NotifyMessArgs
    Inherits System.EventArgs
    Private bodyValue As Object
    Private captionValue As Object
    Public Sub New(caption As Object, body As Object)
        captionValue = caption
        bodyValue = body
    End Sub
    Public ReadOnly Property Body As Object
        Get
            Return Me.bodyValue
        End Get
    End Property
    Public ReadOnly Property Caption As Object
        Get
            Return Me.captionValue
        End Get
    End Property
End Class

''' <summary>
''' Instance fields hold options, and Save asks the shared API instance for filename to persist
''' settings; the Shared members are general helpers that use no instance state.
''' </summary>
Public Class Settings
    Private filename As String = ""

    Public lastDatabaseOpened As String = ""
    Public filterSelectedName As String = ""
    Public timeTrackingEnabled As Boolean = False
    Public readingDepth As Integer = 0

    Public backupPath As String = ""
    Public backupFrequentie As String = ""
    Public lastBackupMade As Date

    Public numberRuleChanged As String = "keep"

    Public BridgeFullPathToTemplate As String = ""
    Public BridgePathToEstimate As String = ""
    Public BridgeFileNameOfEstimate As String = ""
    Private Shared logger As Logger = LogManager.GetCurrentClassLogger
    Public Sub New()
    End Sub
    Public Sub New(filename As String)
        Me.filename = filename
    End Sub

    Public Shared Function DateToString(datetime As Date, col As Column) As String
        Try
            ' The check is case-sensitive. A format containing "MM" is used as a custom DateTime
            ' format, so "dd-MM-yyyy HH:mm" prints that way, while a format with only "mm" or
            ' neither falls back to the culture's short date plus short time. A Nothing format
            ' throws, which is caught and gives an empty string.
            If col.NumberFormat.Contains("MM") Then
                Return datetime.ToString(col.NumberFormat)
            Else
                Return datetime.ToShortDateString & " " & datetime.ToShortTimeString
            End If
        Catch ex As Exception
            Utility.MyError(ex, False)
        End Try
        Return ""
    End Function
    Public Shared Function JulianToOA(julian As Double)
        Dim OA = 0.0
        Try
            ' Values at or below 2415018 are not converted and give 0.0. With no declared return
            ' type the function returns an Object: a boxed Double, or Nothing after an error.
            If julian > 2415018 Then 'dan pas uitrekenen
                Dim dt As Date = Common.DateTimeFromJulianDay(julian, 0)
                OA = dt.ToOADate
            End If
        Catch ex As Exception
            Utility.MyError(julian.ToString, ex, True)
            Return Nothing
        End Try
        Return OA
    End Function
    Public Shared Function OAToJulian(OA As Double) As Double
        Dim julian As Double = OA
        Try

            ' Date.FromOADate throws for values outside its range. That case and any date before
            ' 1900 are both mapped to the Julian day of the first day of 1900.
            Dim d As Date = Date.FromOADate(julian)
            If d.Year < 1900 Then
                d = New Date(1900, 1, 1)
            End If
            julian = Common.JulianDayFromDateTime(d, 0)

        Catch ex As Exception
            Dim d As Date = New Date(1900, 1, 1)
            julian = Common.JulianDayFromDateTime(d, 0)
        End Try
        Return julian
    End Function
    ''' <summary>
    ''' Returns an Object, like JulianToOA: the Julian day as a boxed Double, or Nothing if the
    ''' conversion throws.
    ''' </summary>
    Public Shared Function JulianDayFromDateTime(p1 As Date)
        Dim julian As Double = 0
        Try
            julian = Common.JulianDayFromDateTime(p1, 0)

        Catch ex As Exception
            Utility.MyError(ex, False)
            Return Nothing
        End Try
        Return julian
    End Function
    Public Shared Function GetBelongsToFromID(id As Integer, filename As String) As String
        Try
            ' Only the first column returned for id is used; an empty result and an error both
            ' yield an empty string.
            Dim lc As Columns = Columns.LstColumns(id, filename)
            If lc.Count > 0 Then
                Return lc.First.BelongsTo
            Else
                Return ""
            End If
        Catch ex As Exception
            Utility.MyError(ex, False)
        End Try
        Return ""
    End Function
    Public Shared Function GetColumnInsertCommandText(col As Column) As String
        Return "INSERT INTO XTendedFieldNames (InternalFieldName, DisplayedFieldName, UseWhat, IsFreeField, IsIdentifier, " &
                   "PositionOfField, Width, DoNotWordWrap, Visible, EntryAllowed, BelongsToID, IDToShow, Formula, WhichTotal, " &
                   "ListBoxData, DefaultValueTextField, DefaultValueNumericField, NumberFormat, ParentColumn) " &
                   "VALUES (@Mnemonic, @FirstHeaderAll, '" & col.UseWhatEnum.GetHashCode & "', '" & col.IsFreeField.GetHashCode & "','" & col.IsIdentifier.GetHashCode & "', " &
                   "'" & col.Position & "', '" & col.Width & "', '" & col.DoNotWordWrap.GetHashCode & "' , '" & col.IsVisible.GetHashCode &
                   "', '" & col.ReadWrite.GetHashCode & "','" & col.BelongsToID & "', '" & col.IDToShow & "', @Formula, '" & col.WhichTotalEnum.GetHashCode &
                   "' , @ListBoxData, @DefaultValueTextField, '" & col.DefaultValueNumericField & "', '" & QuoteLiteral(col.NumberFormat) & "', @ParentColumn)"
    End Function
    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a '...' SQL literal: it's becomes
    ''' it''s. Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function QuoteLiteral(value As String) As String
        If value Is Nothing Then
            Return ""
        End If
        Return value.Replace("'", "''")
    End Function
    Public Shared Function GetColumnUpdateCommandText(col As Column) As String
        ' Width is written only when it is positive, so a Width of 0 leaves the stored width
        ' unchanged. Every other listed column is overwritten, including colors, font and
        ' alignment, which the insert does not set. The row is chosen by col.RowID, and the same
        ' six parameters as the insert must be bound.
        Dim newWidth = ""
        If col.Width > 0 Then
            newWidth = ", Width = '" & col.Width & "'"
        End If
        Return "UPDATE XtendedFieldNames SET InternalFieldName = @Mnemonic, DisplayedFieldName = @FirstHeaderAll , UseWhat = '" & col.UseWhatEnum.GetHashCode &
                   "', Formula = @Formula , WhichTotal = '" & col.WhichTotalEnum.GetHashCode & "', ListBoxData = @ListBoxData, BackColor = '" & col.Color &
                   "' , ForeColor = '" & col.FontColor & "' , Bold = '" & col.Bold.GetHashCode & "'  , Itelic = '" & col.Italic.GetHashCode &
                   "' , Strike = '" & col.Strike.GetHashCode & "',  Underline = '" & col.Underline.GetHashCode & "' , FontName = '" & QuoteLiteral(col.FontFamily) & "' , FontSize = '" & col.FontSize &
                   "', PositionOfField = '" & col.Position & "' , HAlign = '" & col.Alignment.GetHashCode & "'" & newWidth & " , FieldSize = '" & col.FieldSize &
                   "' , DoNotWordWrap = '" & col.DoNotWordWrap.GetHashCode & "', IsIdentifier = '" & col.IsIdentifier.GetHashCode &
                   "' , Visible = '" & col.IsVisible.GetHashCode & "', EntryAllowed = '" & col.ReadWrite.GetHashCode & "', BelongsToID = '" & col.BelongsToID &
                   "', IDToShow = '" & col.IDToShow & "', DefaultValueTextField = @DefaultValueTextField, DefaultValueNumericField = '" & col.DefaultValueNumericField &
                   "', NumberFormat = '" & QuoteLiteral(col.NumberFormat) & "', ParentColumn = @ParentColumn WHERE RowID = '" & col.RowID & "'"
    End Function

    Public Shared Function GetFreeFieldInsertCommandText(ff As FreeField) As String
        ' GUID and ParentGUID are inlined through QuoteLiteral. The three value columns are left
        ' as parameters whose names match the FreeField properties NumericValue, TextValue and
        ' Anydocument.
        Return "INSERT INTO XtendedFieldValues (GUID, ParentGUID, rowIDInNames, BelongsToID, NumericValue, TextValue, Anydocument) VALUES " &
                "('" & QuoteLiteral(ff.Guid) & "', '" & QuoteLiteral(ff.ParentGUID) & "', '" & ff.rowIDInNames & "', '" & ff.belongsToID & "', @NumericValue, @TextValue , @Anydocument)"
    End Function
    Public Shared Function GetFreeFieldUpdateCommandText(ff As FreeField) As String
        ' Only the three value columns change, and the row is found by ff.id, so this fits a
        ' FreeField whose IsNew is False.
        Return "UPDATE XtendedFieldValues SET NumericValue = @NumericValue,  TextValue = @TextValue,  Anydocument = @Anydocument WHERE RowID = '" & ff.id & "'"
    End Function

    ''' <summary>
    ''' Declared as a Function without a return value, so it returns Nothing; the saving is done by
    ''' SaveSettings on the shared API instance for filename.
    ''' </summary>
    Public Function Save()
        DB_API.DB_APIShared(filename).SaveSettings()
    End Function
    Public Shared Function GetIndexOfValue(dict As Dictionary(Of String, String), Value As String) As Integer
        Try
            ' Values are copied in the dictionary's enumeration order, and the position of the
            ' first equal value is returned, or -1 when it is absent. An empty dictionary gives a
            ' zero-length array and so -1. An error, such as a Nothing dictionary, returns 0, the
            ' same result as a match in first place.
            Dim vals(dict.Count - 1) As String
            dict.Values.CopyTo(vals, 0)
            Return Array.IndexOf(vals, Value)
        Catch ex As Exception
            Utility.MyError(ex, False)
        End Try
        Return 0
    End Function
    Public Shared Function GetIndexOfKey(dict As Dictionary(Of String, String), Key As String) As Integer
        Try
            ' Works like GetIndexOfValue but over the keys. A key's index equals its value's
            ' position, because a Dictionary enumerates Keys and Values in the same order.
            Dim vals(dict.Count - 1) As String
            dict.Keys.CopyTo(vals, 0)
            Return Array.IndexOf(vals, Key)
        Catch ex As Exception
            Utility.MyError(ex, False)
        End Try
        Return 0
    End Function

    Public Shared Function GetANG(dict As Dictionary(Of String, String), Value As String) As String
        Try
            ' Reverse lookup by position: the value's index in Values picks the key at that index
            ' in Keys. With "a" mapped to "x" and "b" to "y", GetANG(dict, "y") gives "b". An
            ' absent value comes back unchanged, and a value held by several keys returns the
            ' first of them.
            If dict.ContainsValue(Value) Then 'als het om opgemaakte taal gaat onderzoek in hoeverre aanwezig
                Dim vals(dict.Count - 1) As String
                dict.Values.CopyTo(vals, 0)
                Return dict.Keys(Array.IndexOf(vals, Value))
            Else
                'niet in ontleed deel actie nodig
                Return Value
            End If

        Catch ex As Exception
            Utility.MyError(ex, False)
            Return Nothing
        End Try
    End Function

    Public Shared Function GetLOC(dict As Dictionary(Of String, String), Key As String) As String
        Try
            ' Key-to-value counterpart of GetANG, found through the key's position. With the same
            ' dictionary, GetLOC(dict, "b") gives "y", and an unknown key is returned as is.
            If dict.ContainsKey(Key) Then 'als het om opgemaakte taal gaat onderzoek in hoeverre aanwezig
                Dim keys(dict.Count - 1) As String
                dict.Keys.CopyTo(keys, 0)
                Return dict.Values(Array.IndexOf(keys, Key))
            Else
                'niet in ontleed deel actie nodig
                Return Key
            End If

        Catch ex As Exception
            Utility.MyError(ex, False)
            Return Nothing
        End Try
    End Function

    Public Shared Sub SaveToLog(title As String, message As String, Optional exc As Boolean = False)
        Dim todaySt = Date.Now.ToShortDateString.Replace("/", "-").Replace("\", "-")
        ' One log file per day, named by the culture's short date with slashes turned into dashes. The folder must already exist,
        ' or CreateText throws, and nothing here catches it.
        Dim fp = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "QDV\\ManagementTools\\" & todaySt)

        If Not IO.File.Exists(fp) Then 'Als bestand niet bedstaat maak dan een nieuw bestand (met deze naam)
            Dim sw As System.IO.StreamWriter = System.IO.File.CreateText(fp)
            ' A new file starts with the date and a blank line, because WriteLine adds its own
            ' line break after the NewLine.
            sw.WriteLine(Date.Now.ToShortDateString & Environment.NewLine)
            sw.Flush()
            sw.Close()
        End If
        Dim hours As String = Date.Now.Hour.ToString
        ' Hours, minutes and seconds are padded to two digits. Milliseconds are also padded only
        ' to two, so 7 ms gives "07" but 123 stays "123"; at 9:05:03 and 7 ms the stamp is
        ' "09u05m03s07".
        If hours.Length = 1 Then
            hours = "0" & hours
        End If
        Dim minutes As String = Date.Now.Minute.ToString
        If minutes.Length = 1 Then
            minutes = "0" & minutes
        End If
        Dim seconds As String = Date.Now.Second.ToString
        If seconds.Length = 1 Then
            seconds = "0" & seconds
        End If
        Dim milliseconds As String = Date.Now.Millisecond.ToString
        If milliseconds.Length = 1 Then
            milliseconds = "0" & milliseconds
        End If
        Dim todayStTime = hours & "u" & minutes & "m" & seconds & "s" & milliseconds
        Dim totalst As String = ""
        ' Each entry is one tab-separated line: the stamp, an EXCEPTION: marker when exc is True,
        ' then the title and the message.
        If exc Then
            totalst = todayStTime & vbTab & "EXCEPTION:" & vbTab & title & vbTab & message
        Else
            totalst = todayStTime & vbTab & title & vbTab & message
        End If
        ' The file is reopened for appending and closed again for every entry.
        Dim sw1 As System.IO.StreamWriter = System.IO.File.AppendText(fp)
        sw1.WriteLine(totalst)
        sw1.Flush()
        sw1.Close()
    End Sub
End Class

''' <summary>
''' Plain record of a RowID, a Name and a Filename, with no behavior of its own.
''' </summary>
Public Class ProfileReport

    Public Property RowID As Integer
    Public Property Name As String

    Public Property Filename As String
End Class
