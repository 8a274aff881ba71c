Imports System.Globalization

Namespace QDAPI

    ''' <summary>
    ''' The columns of a time frame (a set of fields of the planner): one position per period (or
    ''' per sub-period of a period) from the start date, and the texts of their two header rows.
    ''' </summary>
    Public Class SetPlannerCols

        ''' <summary>How the periods are written: full names, short names or numbers.</summary>
        Public Enum WordShape
            Full = 0
            [Short] = 1
            Number = 2
        End Enum

        Public Enum Period
            [None] = 0
            Day = 1
            Week = 2
            Month = 3
            Quater = 4
            Year = 5
            Decade = 6
        End Enum

        ''' <summary>The largest number of positions a time frame may have.</summary>
        Public Const MaxPositions As Integer = 1000

        Private Shared Function ToEPeriod(p As Period) As EPeriod
            Select Case p
                Case Period.Day : Return EPeriod.Day
                Case Period.Week : Return EPeriod.Week
                Case Period.Month : Return EPeriod.Month
                Case Period.Quater : Return EPeriod.Quarter
                Case Period.Year : Return EPeriod.Year
                Case Period.Decade : Return EPeriod.Decade
                Case Else : Return EPeriod.None
            End Select
        End Function

        ''' <summary>The date one period after a date.</summary>
        Public Shared Function AddPeriod(d As Date, p As EPeriod, Optional count As Integer = 1) As Date
            Select Case p
                Case EPeriod.Day : Return d.AddDays(count)
                Case EPeriod.Week : Return d.AddDays(7 * count)
                Case EPeriod.Month : Return d.AddMonths(count)
                Case EPeriod.ep_bimonth : Return d.AddMonths(2 * count)
                Case EPeriod.Quarter : Return d.AddMonths(3 * count)
                Case EPeriod.Quadrimester : Return d.AddMonths(4 * count)
                Case EPeriod.Semester : Return d.AddMonths(6 * count)
                Case EPeriod.Year : Return d.AddYears(count)
                Case EPeriod.Decade : Return d.AddYears(10 * count)
                Case Else : Return d.AddDays(count)
            End Select
        End Function

        Private Shared Function Label(d As Date, p As EPeriod, shape As WordShape, index As Integer) As String
            Dim ci = CultureInfo.CurrentCulture
            If shape = WordShape.Number Then Return (index + 1).ToString(ci)
            Dim full = shape = WordShape.Full
            Select Case p
                Case EPeriod.Day : Return d.ToString(If(full, "ddd d MMM yyyy", "dd/MM"), ci)
                Case EPeriod.Week : Return If(full, "Week ", "W") & ci.Calendar.GetWeekOfYear(d, CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday) & If(full, " " & d.Year, "")
                Case EPeriod.Month, EPeriod.ep_bimonth : Return d.ToString(If(full, "MMMM yyyy", "MMM yy"), ci)
                Case EPeriod.Quarter : Return If(full, "Quarter ", "Q") & ((d.Month - 1) \ 3 + 1) & " " & d.ToString(If(full, "yyyy", "yy"), ci)
                Case EPeriod.Quadrimester : Return If(full, "Quadrimester ", "T") & ((d.Month - 1) \ 4 + 1) & " " & d.ToString(If(full, "yyyy", "yy"), ci)
                Case EPeriod.Semester : Return If(full, "Semester ", "S") & ((d.Month - 1) \ 6 + 1) & " " & d.ToString(If(full, "yyyy", "yy"), ci)
                Case EPeriod.Year : Return d.ToString("yyyy", ci)
                Case EPeriod.Decade : Return d.Year & "-" & (d.Year + 9)
                Case Else : Return (index + 1).ToString(ci)
            End Select
        End Function

        ''' <summary>
        ''' The texts of the positions: row i = position i, column 0 = its period, column 1 = its
        ''' sub-period ("" when there is none), column 2 = its start date (invariant "yyyy-MM-dd").
        ''' NumberOfPeriods is brought within what the positions allow; LastPeriodIndex receives
        ''' the largest number of periods allowed.
        ''' </summary>
        Public Shared Function GetTextValuesForRow(ByVal UseWhat As WordShape, ByVal StartDate As Date, ByVal MainPeriod As Period, ByVal SubPeriod As Period,
                                                   ByRef NumberOfPeriods As Integer, ByRef LastPeriodIndex As Integer) As String(,)
            Return Build(UseWhat, StartDate, ToEPeriod(MainPeriod), ToEPeriod(SubPeriod), NumberOfPeriods, LastPeriodIndex)
        End Function

        Private Shared Function Build(shape As WordShape, start As Date, main As EPeriod, [sub] As EPeriod, ByRef periods As Integer, ByRef lastIndex As Integer) As String(,)
            If main = EPeriod.None Then main = EPeriod.Month
            If [sub] = main OrElse [sub] = EPeriod.Minute Then [sub] = EPeriod.None
            Dim rows As New List(Of String())
            Dim d As Date = start.Date
            Dim p As Integer = 0
            lastIndex = 0
            ' The largest number of periods whose positions fit.
            Dim probe As Date = d
            Dim count As Integer = 0
            While lastIndex < MaxPositions
                Dim nextMain = AddPeriod(probe, main)
                Dim subs As Integer = 1
                If [sub] <> EPeriod.None Then
                    subs = 0
                    Dim s = probe
                    While s < nextMain
                        subs += 1
                        s = AddPeriod(s, [sub])
                    End While
                End If
                If count + subs > MaxPositions Then Exit While
                count += subs
                lastIndex += 1
                probe = nextMain
            End While
            If periods < 1 Then periods = 1
            If periods > lastIndex Then periods = lastIndex
            For i = 0 To periods - 1
                Dim nextMain = AddPeriod(d, main)
                If [sub] = EPeriod.None Then
                    rows.Add({Label(d, main, shape, i), "", d.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)})
                Else
                    Dim s = d
                    Dim j = 0
                    While s < nextMain
                        rows.Add({Label(d, main, shape, i), Label(s, [sub], shape, j), s.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)})
                        s = AddPeriod(s, [sub])
                        j += 1
                    End While
                End If
                d = nextMain
            Next
            Dim result(rows.Count - 1, 2) As String
            For i = 0 To rows.Count - 1
                For c = 0 To 2
                    result(i, c) = rows(i)(c)
                Next
            Next
            Return result
        End Function

        ''' <summary>
        ''' The texts of the positions of a time frame as a set of fields defines it (see the other
        ''' overload). With ColID_PosID column 1 holds the number of the position (1, 2...), with
        ''' FieldName column 0 holds the name of the time frame fields.
        ''' </summary>
        Public Shared Function GetTextValuesForRow(ByVal Info As Estimate.SetOfFieldInfo, ByVal Show As Common.EShowInHeader) As String(,)
            If Info Is Nothing Then Return New String(-1, 2) {}
            Dim periods As Integer = CInt(Math.Max(1, Math.Round(Info.Periods)))
            Dim lastIndex As Integer
            Dim shape = If(Info.UseWhat >= 0 AndAlso Info.UseWhat <= 2, CType(Info.UseWhat, WordShape), WordShape.Full)
            Dim start = If(Info.StartDate = Date.MinValue, Date.Today, Info.StartDate)
            Dim result = Build(shape, start, Info.MainPeriod, Info.SubPeriod, periods, lastIndex)
            For i = 0 To result.GetUpperBound(0)
                Select Case Show
                    Case Common.EShowInHeader.ColID_PosID
                        result(i, 1) = (i + 1).ToString(CultureInfo.InvariantCulture)
                    Case Common.EShowInHeader.FieldName
                        If Info.NameOfTimeFrameFields <> "" Then result(i, 0) = Info.NameOfTimeFrameFields & " " & result(i, 0)
                End Select
            Next
            Return result
        End Function

    End Class

End Namespace
