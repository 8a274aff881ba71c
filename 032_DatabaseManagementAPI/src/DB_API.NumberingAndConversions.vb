' Keeps the Numbering settings stored in the SQLite database in step with the class fields, and
' supplies conversion helpers used alongside them. FillNumbering loads the fields from the first
' row, or inserts the current field values when the table is empty, and SaveNumbering writes the
' fields back. Both open the shared Connection on demand, work inside a transaction and close it
' again in Finally. GetGreatestName scans a caller's query for the largest numeric tail of
' EstimateNumber values. The Julian-day pair converts between DateTime and Julian day numbers,
' with an optional whole-hour zone shift, and the remaining functions adapt number text to the
' current culture.
Imports System.Data.SQLite
Imports NLog
Imports LorsaTro
Imports LorsaTro.Data
Imports LorsaTroAPI
Imports MelneRia
Imports WorkbookView

Partial Public Class DB_API

    'VARIABLES  //////////////////////////////////

    Public Sub SaveNumbering()
        Try
            ' A State of 0 is ConnectionState.Closed, so the connection is opened only when it is
            ' not already open.
            If Connection.State = 0 Then Connection.Open()
            Using trans As SQLiteTransaction = Connection.BeginTransaction()
                Try
                    Using Cmd As SQLiteCommand = Connection.CreateCommand()

                    ' The statement has no WHERE clause, so every row in Numbering gets these
                    ' values. The numeric fields are spliced in as text, while the string fields
                    ' go through the parameters added below.
                    Cmd.CommandText = "UPDATE Numbering SET Prefix = '" & prefix & "', " & " PrefixLong = '" & prefixLong & "', FixedPrefix = @fixedPrefix,  " & " FirstNext = '" & firstNext & "', " _
                     & " FirstNextLong = '" & firstNextLong & "', FixedNext = @fixedNext,  " & " Suffix = '" & suffix & "', " & " SuffixLong = '" & suffixLong & "', FixedSuffix = @fixedSuffix,  " & " SecondNext = '" & secondNext & "', " _
                     & " SecondNextLong = '" & secondNextLong & "', FixedSecondNext = @fixedSecondNext,  " & " Number = @number, " & " NumberLong = '" & numberLong & "', Seperator = @seperator, NumberPosition = '" & numberPosition & "'"

                    Cmd.Parameters.Add(New SQLiteParameter("@fixedPrefix", fixedPrefix))
                    Cmd.Parameters.Add(New SQLiteParameter("@fixedNext", fixedNext))
                    Cmd.Parameters.Add(New SQLiteParameter("@fixedSuffix", fixedSuffix))
                    Cmd.Parameters.Add(New SQLiteParameter("@fixedSecondNext", fixedSecondNext))
                    ' A Nothing number or seperator is sent as an empty string through If(x, "").
                    ' The four fixed fields above are passed as they stand.
                    Cmd.Parameters.Add(New SQLiteParameter("@number", If(number, "")))
                    Cmd.Parameters.Add(New SQLiteParameter("@seperator", If(seperator, "")))

                    logger.Trace(Cmd.CommandText)

                    Cmd.ExecuteNonQuery()
                    End Using

                    ' The commit runs only after the update succeeds. On failure the inner Catch
                    ' rolls back and shows MainMessageError without rethrowing, so the outer Catch
                    ' only sees failures from opening the connection, starting the transaction or
                    ' the rollback itself.
                    trans.Commit()
                Catch e As Exception
                    trans.Rollback()
                    QDAPI.Common.MyMsgBoxForAPI(MainMessageError, MsgBoxStyle.Exclamation, "", Nothing)
                End Try
            End Using
        Catch ex As Exception
            Utility.MyError(ex, False)
            Messenger.sharedMessage.NotifyMessage("error", ex.ToString())
        Finally
            ' The connection is closed on every exit path, so each call reopens it and callers
            ' cannot rely on it staying open.
            If Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Loads the Numbering fields from the table and, when the table has no row yet, seeds it with
    ''' the current field values so later loads and SaveNumbering have a row to work on.
    ''' </summary>
    Public Sub FillNumbering()
        Try
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using trans As SQLiteTransaction = Connection.BeginTransaction()
                Using cmd As New SQLiteCommand(Connection)
                    Try
                        cmd.CommandText = "SELECT * FROM Numbering"

                        Dim reader As SQLiteDataReader = cmd.ExecuteReader()
                        Dim readFalled As Boolean = False
                        ' Only the first row is read. readFalled records whether a row existed,
                        ' which decides the insert below.
                        If reader.Read() Then
                            readFalled = True
                            ' GetOrdinal throws when a column is missing. That exception lands in
                            ' the Catch below, which rolls back and leaves every field unchanged.
                            Dim prefixIndex As Integer = reader.GetOrdinal("Prefix")
                            Dim prefixLongIndex As Integer = reader.GetOrdinal("PrefixLong")
                            Dim firstNextIndex As Integer = reader.GetOrdinal("FirstNext")
                            Dim firstNextLongIndex As Integer = reader.GetOrdinal("FirstNextLong")
                            Dim suffixIndex As Integer = reader.GetOrdinal("Suffix")
                            Dim suffixLongIndex As Integer = reader.GetOrdinal("SuffixLong")
                            Dim secondNextIndex As Integer = reader.GetOrdinal("SecondNext")
                            Dim secondNextLongIndex As Integer = reader.GetOrdinal("SecondNextLong")
                            Dim numberIndex As Integer = reader.GetOrdinal("Number")
                            Dim numberLongIndex As Integer = reader.GetOrdinal("NumberLong")
                            Dim fixedPrefIndex As Integer = reader.GetOrdinal("FixedPrefix")
                            Dim fixedNextIndex As Integer = reader.GetOrdinal("FixedNext")
                            Dim fixedSecondNextIndex As Integer = reader.GetOrdinal("FixedSecondNext")
                            Dim fixedSuffixIndex As Integer = reader.GetOrdinal("FixedSuffix")
                            Dim seperatorIndex As Integer = reader.GetOrdinal("Seperator")
                            Dim numberPositionIndex As Integer = reader.GetOrdinal("NumberPosition")
                            ' Each column is read in its own Try, so a type mismatch or DBNull
                            ' only logs the column name with its raw value and keeps that field's
                            ' previous value, while the remaining columns still load. Prefix,
                            ' FirstNext, Suffix and SecondNext are read as Int32, the *Long
                            ' columns and NumberPosition as Double, and the rest as String.
                            Try
                                prefix = reader.GetInt32(prefixIndex)
                            Catch ex As Exception
                                Utility.MyError("prefix" & reader.GetValue(prefixIndex).ToString(), ex, True)
                            End Try
                            Try
                                prefixLong = reader.GetDouble(prefixLongIndex)
                            Catch ex As Exception
                                Utility.MyError("prefixLong" & reader.GetValue(prefixLongIndex).ToString(), ex, True)
                            End Try
                            Try
                                firstNext = reader.GetInt32(firstNextIndex)
                            Catch ex As Exception
                                Utility.MyError("firstNext" & reader.GetValue(firstNextIndex).ToString(), ex, True)
                            End Try
                            Try
                                firstNextLong = reader.GetDouble(firstNextLongIndex)
                            Catch ex As Exception
                                Utility.MyError("firstNextLong" & reader.GetValue(firstNextLongIndex).ToString(), ex, True)
                            End Try
                            Try
                                suffix = reader.GetInt32(suffixIndex)
                            Catch ex As Exception
                                Utility.MyError("suffix" & reader.GetValue(suffixIndex).ToString(), ex, True)
                            End Try
                            Try
                                suffixLong = reader.GetDouble(suffixLongIndex)
                            Catch ex As Exception
                                Utility.MyError("suffixLong" & reader.GetValue(suffixLongIndex).ToString(), ex, True)
                            End Try
                            Try
                                secondNext = reader.GetInt32(secondNextIndex)
                            Catch ex As Exception
                                Utility.MyError("secondNext" & reader.GetValue(secondNextIndex).ToString(), ex, True)
                            End Try
                            Try
                                secondNextLong = reader.GetDouble(secondNextLongIndex)
                            Catch ex As Exception
                                Utility.MyError("secondNextLong" & reader.GetValue(secondNextLongIndex).ToString(), ex, True)
                            End Try
                            Try
                                number = reader.GetString(numberIndex)
                            Catch ex As Exception
                                Utility.MyError("number" & reader.GetValue(numberIndex).ToString(), ex, True)
                            End Try
                            Try
                                numberLong = reader.GetDouble(numberLongIndex)
                            Catch ex As Exception
                                Utility.MyError("numberLong" & reader.GetValue(numberLongIndex).ToString(), ex, True)
                            End Try
                            Try
                                fixedPrefix = reader.GetString(fixedPrefIndex)
                            Catch ex As Exception
                                Utility.MyError("fixedPrefix" & reader.GetValue(fixedPrefIndex).ToString(), ex, True)
                            End Try
                            Try
                                fixedNext = reader.GetString(fixedNextIndex)
                            Catch ex As Exception
                                Utility.MyError("fixedNext" & reader.GetValue(fixedNextIndex).ToString(), ex, True)
                            End Try
                            Try
                                fixedSecondNext = reader.GetString(fixedSecondNextIndex)
                            Catch ex As Exception
                                Utility.MyError("fixedSecondNext" & reader.GetValue(fixedSecondNextIndex).ToString(), ex, True)
                            End Try
                            Try
                                fixedSuffix = reader.GetString(fixedSuffixIndex)
                            Catch ex As Exception
                                Utility.MyError("fixedSuffix" & reader.GetValue(fixedSuffixIndex).ToString(), ex, True)
                            End Try
                            Try
                                seperator = reader.GetString(seperatorIndex)
                            Catch ex As Exception
                                Utility.MyError("seperator" & reader.GetValue(seperatorIndex).ToString(), ex, True)
                            End Try
                            Try
                                numberPosition = reader.GetDouble(numberPositionIndex)
                            Catch ex As Exception
                                Utility.MyError("numberPosition" & reader.GetValue(numberPositionIndex).ToString(), ex, True)
                            End Try
                        End If
                        ' The reader is closed before the same command object is reused for the
                        ' insert.
                        reader.Close()
                        ' On an empty table, whatever the fields currently hold is written as the
                        ' first row, so the next FillNumbering finds a row and reads it back.
                        If Not readFalled Then

                            cmd.CommandText = "INSERT INTO Numbering (Prefix, PrefixLong, FixedPrefix, FirstNext, FirstNextLong, FixedNext, Suffix, SuffixLong, FixedSuffix, SecondNext, SecondNextLong, FixedSecondNext, Number, NumberLong, Seperator, NumberPosition)" &
                                " VALUES ('" & prefix & "', '" & prefixLong & "',  @fixedPrefix, '" & firstNext & "', '" & firstNextLong & "',  @fixedNext, '" & suffix & "', '" & suffixLong & "', @fixedSuffix" &
                                ", '" & secondNext & "', '" & secondNextLong & "',  @fixedSecondNext, @number, '" & numberLong & "', @seperator, '" & numberPosition & "')"

                            ' Nothing strings become empty text here, unlike SaveNumbering, which
                            ' passes the fixed fields as they are.
                            cmd.Parameters.Add(New SQLiteParameter("@fixedPrefix", If(fixedPrefix, "")))
                            cmd.Parameters.Add(New SQLiteParameter("@fixedNext", If(fixedNext, "")))
                            cmd.Parameters.Add(New SQLiteParameter("@fixedSuffix", If(fixedSuffix, "")))
                            cmd.Parameters.Add(New SQLiteParameter("@fixedSecondNext", If(fixedSecondNext, "")))
                            cmd.Parameters.Add(New SQLiteParameter("@number", If(number, "")))
                            cmd.Parameters.Add(New SQLiteParameter("@seperator", If(seperator, "")))

                            logger.Trace(cmd.CommandText)

                            cmd.ExecuteNonQuery()

                        End If

                        ' One commit covers both the read-only path and the seeding insert.
                        trans.Commit()
                    Catch e As Exception
                        ' Failures here are logged and rolled back, and the fields keep
                        ' their values.
                        Utility.MyError(e, False)
                        trans.Rollback()
                    End Try
                End Using
            End Using

        Catch ex As Exception
            ' This Catch handles failures outside the inner Try, such as opening the connection or
            ' beginning the transaction.
            Utility.MyError(ex, False)
            Messenger.sharedMessage.NotifyMessage("error", ex.ToString())
        Finally
            If Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs the caller's query, which must return an EstimateNumber column, and returns as text the
    ''' largest whole number found after the first TheMaxLength+1 characters of each value. It
    ''' returns "0" when no row yields a number or when the query fails before any does.
    ''' </summary>
    Public Function GetGreatestName(ByVal TheQuery As String, TheMaxLength As Integer) As String
        Dim TmpInt As New Integer, retInt As New Integer
        Dim sName As String
        Try
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using trans As SQLiteTransaction = Connection.BeginTransaction()
                Using Cmd As New SQLiteCommand(Connection)
                    Try
                        Cmd.CommandText = TheQuery
                        logger.Trace(Cmd.CommandText)
                        Dim reader As SQLiteDataReader = Cmd.ExecuteReader()
                        While reader.Read()
                            ' The value is padded with 20 spaces, and Mid (1-based) takes up to 20
                            ' characters starting just past TheMaxLength+1, then trims them. For
                            ' example, with TheMaxLength 3, "ABC-0042" gives "0042".
                            sName = Trim(Mid(reader("EstimateNumber").ToString() & Space(20), TheMaxLength + 2, 20))
                            If sName.Contains("-") Then
                                ' Only the part after the last dash counts. With TheMaxLength 3,
                                ' "ABC-2023-0107" yields "2023-0107", which becomes "0107" and
                                ' parses as 107.
                                sName = sName.Substring(sName.LastIndexOf("-") + 1)
                            End If

                            ' A blank tail is turned into "0", so it can never raise the maximum.
                            If sName = "" Then sName = "0"
                            Try
                                ' Tails that do not parse are skipped. Because retInt starts at 0,
                                ' a negative number never wins.
                                If Integer.TryParse(sName, TmpInt) Then
                                    If TmpInt > retInt Then retInt = TmpInt
                                End If
                            Catch exc As Exception
                                Utility.MyError("error", exc, True)
                            End Try
                        End While
                        reader.Close()
                        trans.Commit()
                    Catch e As Exception
                        ' The rollback does not log anything, and retInt keeps the largest value
                        ' reached before the failure, so a partial maximum can still be returned.
                        trans.Rollback()
                    End Try
                End Using
            End Using

        Catch ex As Exception
            Utility.MyError(ex, False)
        Finally
            If Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
        End Try
        Return CStr(retInt)
    End Function

    ''' <summary>
    ''' Turns the fractional part of a Julian day into seconds of the day, digit by digit. Each
    ''' digit after the comma is worth 8640 seconds (a tenth of 86400) scaled down by its position.
    ''' For example, 0.25 gives "25", and 2·8640 + 5·8640/10 = 21600 seconds, which is six hours.
    ''' </summary>
    Public Function GetJulianTime(julianRem As Double) As Integer
        Dim result As Double = 0
        Dim i As Integer
        Try
            ' Digits are taken after the first comma of the culture-formatted text, so the result
            ' is only meaningful where ToString writes a comma as the decimal mark.
            Dim s As String = julianRem.ToString().Substring(julianRem.ToString().IndexOf(",") + 1)
            For i = 0 To s.Length - 1
                Dim c As Char = s.ElementAt(i)
                ' A non-digit character makes Convert.ToInt32 throw. The error is logged and the
                ' seconds summed so far are returned.
                Dim tmp As Integer = Convert.ToInt32(c.ToString()) * 8640
                If tmp > 0 Then
                    If i = 0 Then
                        result += tmp
                    Else
                        result += tmp / Math.Pow(10, i)
                    End If
                End If
            Next
        Catch ex As Exception
            Utility.MyError(ex, False)
        End Try
        ' The sum builds up as a Double, and CInt rounds it to the nearest whole second.
        Return CInt(result)
    End Function

    ''' <summary>
    ''' Computes the Julian day as a Double, including the time of day as a fraction. Tracing noon
    ''' on 1 January 2000: the month becomes 13 of 1999, iA = 2−19+4 = −13, iB = 730134, iC = 428,
    ''' and −13+730134+428+1720994.5 = 2451543.5. Adding dblDay 1.5 gives 2451545.0. The function
    ''' returns 0 if anything throws.
    ''' </summary>
    Shared Function JulianDayFromDateTime(dDate As DateTime, Optional iZone As Integer = 0) As Double
        JulianDayFromDateTime = 0
        '	First calculate the fraction of one day, which has to be
        '   added to the julian Day number. assuming that noon is the
        '   zero hour of julian day, all hours after noon belong to the
        '   actual date, and before noon to the last one.
        Try
            ' The zone is given in whole hours, and the local time is shifted to universal time
            ' before any calculation.
            If iZone <> 0 Then
                dDate = CalcUTFromZT(dDate, iZone)
            End If
            Dim currentYear As Double = dDate.Year
            Dim currentMonth As Double = dDate.Month
            Dim currentDay As Double = dDate.Day
            Dim currentHour As Double = dDate.Hour
            Dim currentMinute As Double = dDate.Minute
            Dim currentSecond As Double = dDate.Second
            ' dblDay is the day of the month plus the elapsed fraction of that day. For example,
            ' 18:00 on day 5 gives 5.75.
            Dim dblDay As Double = currentDay + ((currentHour + currentMinute / 60 + currentSecond / 60 / 60) / 24)
            Dim iGreg As Double
            If currentYear < 1582 Then
                '	we calculate according to Julian calendar
                iGreg = 0
            Else
                '	we calculate according to Gregorian calendar
                iGreg = 1
            End If
            ' January and February count as months 13 and 14 of the previous year, so that a leap
            ' day falls at the end of the counted year.
            If currentMonth = 1 Or currentMonth = 2 Then
                currentYear -= 1
                currentMonth += 12
            End If
            Dim iYearDiv100 As Double = CLng(Math.Floor(currentYear / 100))
            ' The century correction applies only when iGreg is 1. For 1999 it is 2−19+floor(19/4)
            ' = −13.
            Dim iA As Double = (2 - iYearDiv100 + CLng(Math.Floor(iYearDiv100 / 4))) * iGreg
            Dim iB As Double
            If currentYear < 0 Then
                ' The extra −0.75 keeps the floor of a negative year count on the correct side.
                iB = CInt(Math.Floor(365.25 * currentYear - 0.75))
            Else
                iB = CInt(Math.Floor(365.25 * currentYear))
            End If

            ' The 30.6001 factor gives the accumulated days before the shifted month. Month 14
            ' gives floor(428.4014) = 428.
            Dim iC As Double = CInt(Math.Floor(30.6001 * (currentMonth + 1)))

            JulianDayFromDateTime = iA + iB + iC + 1720994.5
            JulianDayFromDateTime += dblDay
        Catch ex As Exception
            Utility.MyError(ex, False)
        End Try
    End Function

    ''' <summary>
    ''' Inverts JulianDayFromDateTime. Tracing 2451545.0: Z = 2451545 with fraction 0.5, endA = 15,
    ''' A = 2451558, B = 2453082, C = 6715, D = 2452653, E = 14. That yields day 1.5 (12:00), month
    ''' 14−13 = 1 and year 6715−4715 = 2000. If anything throws, it returns Nothing, the default
    ''' DateTime.
    ''' </summary>
    Shared Function DateTimeFromJulianDay(fJD As Double, Optional iZone As Integer = 0) As DateTime
        DateTimeFromJulianDay = Nothing
        Try
            Dim currentDay As Integer
            Dim currentMonth As Integer
            Dim currentYear As Integer
            Dim currentHour As Integer
            Dim currentMinute As Integer
            Dim currentSecond As Integer
            Dim fFrac As Double

            ' Adding 0.5 moves the noon-based day onto a midnight boundary, so Z is the day number
            ' and fFrac is the elapsed part of the day.
            fJD += 0.5
            Dim Z As Integer = Math.Floor(fJD)
            fFrac = fJD - Z
            Dim endA As Integer
            Dim A As Integer
            ' Above 2299160 the Gregorian century correction is undone. At or below it, the
            ' Julian-calendar value is used directly.
            If (Z > 2299160) Then
                endA = Math.Floor((Z - 1867216.25) / 36524.25)
                A = Z + 1 + endA - Math.Floor(endA / 4)
            Else
                endA = 0
                A = Z
            End If

            Dim B As Integer = A + 1524
            Dim C As Integer = Math.Floor((B - 122.1) / 365.25)
            Dim D As Integer = Math.Floor(365.25 * C)
            Dim E As Integer = Math.Floor((B - D) / 30.6001)

            ' fnday is the day of the month with the time of day as its fractional part.
            Dim fnday As Double = B - D + fFrac - Math.Floor(30.6001 * E)
            currentDay = Math.Floor(fnday)
            Dim ffrc As Double = (fnday - currentDay) * 24

            currentHour = Math.Floor(ffrc)

            Dim fmin As Double = (ffrc - currentHour) * 60
            currentMinute = Math.Floor(fmin)

            ' Seconds are floored, not rounded, so floating-point error can leave a value one
            ' second short.
            currentSecond = Math.Floor((fmin - currentMinute) * 60)

            ' E values of 14 and 15 map to January and February, undoing the month shift used in
            ' the forward conversion.
            If (E < 13.5) Then
                currentMonth = E - 1
            Else
                currentMonth = E - 13
            End If

            If currentMonth > 2.5 Then
                currentYear = Math.Floor(C - 4716)
            Else
                currentYear = Math.Floor(C - 4715)
            End If

            ' Out-of-range parts make the DateTime constructor throw. The exception is logged and
            ' the default DateTime is returned.
            DateTimeFromJulianDay = New DateTime(currentYear, currentMonth, currentDay, currentHour, currentMinute, currentSecond)
            If iZone <> 0 Then
                DateTimeFromJulianDay = CalcZTFromUT(DateTimeFromJulianDay, iZone)
            End If

        Catch ex As Exception
            Utility.MyError(ex, False)
        End Try
    End Function
    ''' <summary>
    ''' Both branches subtract iZone hours. For example, 14:00 in zone +2 gives 12:00, and 10:00 in
    ''' zone −3 gives 13:00. If the shift overflows the DateTime range, it returns the default
    ''' value.
    ''' </summary>
    Private Shared Function CalcUTFromZT(dDate As Date, iZone As Integer) As Date
        Try
            If iZone >= 0 Then
                Return dDate.Subtract(New TimeSpan(iZone, 0, 0))
            Else
                Return dDate.AddHours(Math.Abs(iZone))
            End If
        Catch ex As Exception
            Utility.MyError(ex, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Mirrors CalcUTFromZT by adding iZone hours, so applying one after the other with the same
    ''' zone restores the original time.
    ''' </summary>
    Private Shared Function CalcZTFromUT(dDate As Date, iZone As Integer) As Date
        Try
            If iZone >= 0 Then
                Return dDate.AddHours(iZone)
            Else
                Return dDate.Subtract(New TimeSpan(Math.Abs(iZone), 0, 0))
            End If
        Catch ex As Exception
            Utility.MyError(ex, False)
        End Try
        Return Nothing
    End Function

    Public Shared Function ColumnLetter(kolom As Integer) As String        ' GEEFT letter(s) van een kolom terug. vb: ColumnLetter(4)=D
        ' The letters come entirely from QDAPI.Common, so any change to the column lettering
        ' belongs there.
        Return QDAPI.Common.GetColumnAsLetters(kolom)
    End Function

    ''' <summary>
    ''' Parses text written with "," as the group separator and "." as the decimal mark under the
    ''' current culture. Failures, including a Nothing argument, are logged and give 0.
    ''' </summary>
    Public Function EnglishStringToGlobalDouble(numberStr As [String]) As Double
        Try
            'replace separators
            numberStr = numberStr.Replace(",", "#NumberGroupSeparator#")
            numberStr = numberStr.Replace(".", "#DecimalSeparator#")
            numberStr = numberStr.Replace("#NumberGroupSeparator#", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator)
            numberStr = numberStr.Replace("#DecimalSeparator#", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            Return System.Convert.ToDouble(numberStr, System.Globalization.CultureInfo.CurrentCulture.NumberFormat)
        Catch ex As Exception
            Utility.MyError(ex, False)
        End Try
        Return 0
    End Function

    'replaces the point or comma with the locale format for the number separator
    Public Shared Function ToLocalNumberFormat(format As [String]) As [String]
        Try
            ' Dots are first turned into commas, and then every comma becomes the culture's
            ' decimal separator, so both marks end up the same. For example, "0.00" gives "0,00"
            ' where the decimal mark is a comma.
            format = format.Replace(".", ",")
            format = format.Replace(",", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator)
            Return format
        Catch ex As Exception
            Utility.MyError(ex, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the BelongsTo value of the first workbook in LstWorkBooks whose BelongsToID matches.
    ''' When the lookup or conversion throws, the error is logged and Nothing, which is 0 for an
    ''' Integer, is returned.
    ''' </summary>
    Public Function GetBelongsTo(belongsToID As Integer) As Integer
        Try
            Dim sWorkBook As WorkbookInfo = LstWorkBooks.Values.FirstOrDefault(Function(sb) sb.BelongsToID = belongsToID)
            If sWorkBook IsNot Nothing Then
                Return CInt(sWorkBook.BelongsTo)
            Else
                Return CInt("")
            End If
        Catch ex As Exception
            Utility.MyError(ex, False)
        End Try
        Return Nothing
    End Function

End Class
