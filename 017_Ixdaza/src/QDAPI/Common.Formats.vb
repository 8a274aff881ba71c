Imports System.Globalization
Imports System.Text
Imports SpreadsheetGear

Namespace QDAPI

    Partial Public Class Common

#Region "Culture"

        ''' <summary>The list separator of the current culture (for example "," or ";").</summary>
        Public Shared ReadOnly Property ListSeparator As String
            Get
                Return CultureInfo.CurrentCulture.TextInfo.ListSeparator
            End Get
        End Property

        ''' <summary>The decimal separator of the current culture.</summary>
        Public Shared ReadOnly Property DecimalSeparator As Char
            Get
                Dim s = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                Return If(s = "", "."c, s(0))
            End Get
        End Property

        Public Shared ReadOnly Property ThousandSeparator As Char
            Get
                Dim s = CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator
                Return If(s = "", " "c, s(0))
            End Get
        End Property

        ''' <summary>A formula written with US separators ("," between arguments, "." in numbers), in the current culture.</summary>
        Public Shared Function FormatFormulaToCurrentCulture(ByVal Formula As String) As String
            Return SwapSeparators(Formula, ",", ".", ListSeparator, CStr(DecimalSeparator))
        End Function

        ''' <summary>A formula of the current culture, written with US separators.</summary>
        Public Shared Function FormatFormulaToUS(ByVal Formula As String) As String
            Return SwapSeparators(Formula, ListSeparator, CStr(DecimalSeparator), ",", ".")
        End Function

        ''' <summary>Replaces the separators outside string literals.</summary>
        Private Shared Function SwapSeparators(formula As String, fromList As String, fromDecimal As String, toList As String, toDecimal As String) As String
            If String.IsNullOrEmpty(formula) OrElse (fromList = toList AndAlso fromDecimal = toDecimal) Then Return formula
            Dim sb As New StringBuilder(formula.Length)
            Dim inString As Boolean = False
            Dim i As Integer = 0
            While i < formula.Length
                Dim c As Char = formula(i)
                If c = """"c Then
                    inString = Not inString
                    sb.Append(c)
                ElseIf Not inString AndAlso String.CompareOrdinal(formula, i, fromList, 0, fromList.Length) = 0 AndAlso fromList <> "" Then
                    sb.Append(toList)
                    i += fromList.Length - 1
                ElseIf Not inString AndAlso String.CompareOrdinal(formula, i, fromDecimal, 0, fromDecimal.Length) = 0 AndAlso fromDecimal <> "" _
                        AndAlso i > 0 AndAlso Char.IsDigit(formula(i - 1)) AndAlso i + fromDecimal.Length < formula.Length AndAlso Char.IsDigit(formula(i + fromDecimal.Length)) Then
                    sb.Append(toDecimal)
                    i += fromDecimal.Length - 1
                Else
                    sb.Append(c)
                End If
                i += 1
            End While
            Return sb.ToString()
        End Function

#End Region

#Region "Columns and dates"

        ''' <summary>The letters of a column from its index (0 is "A", 26 is "AA").</summary>
        Public Shared Function GetColumnAsLetters(ByVal Column As Integer) As String
            Dim result As String = ""
            Dim n As Integer = Column + 1
            While n > 0
                Dim r As Integer = (n - 1) Mod 26
                result = Chr(65 + r) & result
                n = (n - 1) \ 26
            End While
            Return result
        End Function

        ''' <summary>The index of a column from its letters ("A" is 0); -1 when the text has no letters.</summary>
        Public Shared Function GetColumnAsNumber(ByVal Letters As String) As Integer
            Dim result As Integer = 0
            Dim found As Boolean = False
            For Each c As Char In If(Letters, "").ToUpperInvariant()
                If c >= "A"c AndAlso c <= "Z"c Then
                    result = result * 26 + (AscW(c) - 64)
                    found = True
                End If
            Next
            Return If(found, result - 1, -1)
        End Function

        ' The Julian day of 1899-12-30 00:00, the day 0 of OLE automation dates.
        Private Const JulianDayOfOADateZero As Double = 2415018.5

        ''' <summary>The Julian day (with the time as a fraction) of a date, shifted by the given hours.</summary>
        Public Shared Function JulianDayFromDateTime(ByVal d As Date, Optional ByVal ShiftInHours As Double = 0) As Double
            Return d.AddHours(ShiftInHours).ToOADate() + JulianDayOfOADateZero
        End Function

        ''' <summary>The date of a Julian day, shifted by the given hours.</summary>
        Public Shared Function DateTimeFromJulianDay(ByVal JulianDay As Double, Optional ByVal ShiftInHours As Double = 0) As Date
            Return Date.FromOADate(JulianDay - JulianDayOfOADateZero).AddHours(ShiftInHours)
        End Function

#End Region

#Region "Numbers and texts"

        ''' <summary>Rounds half away from zero; negative decimals round to tens, hundreds...</summary>
        Public Shared Function RoundNumber(ByVal Number As Double, ByVal Decimals As Integer) As Double
            If Decimals >= 0 Then Return Math.Round(Number, Math.Min(Decimals, 15), MidpointRounding.AwayFromZero)
            Dim factor As Double = Math.Pow(10, -Decimals)
            Return Math.Round(Number / factor, MidpointRounding.AwayFromZero) * factor
        End Function

        Public Shared Function Bool2SQLValue(ByVal value As Boolean) As Integer
            Return If(value, 1, 0)
        End Function

        ''' <summary>
        ''' 0 when the text is a valid identifier, 1 when it has other characters than letters,
        ''' digits and underscores (spaces and dots may be allowed), 2 when it starts with a digit.
        ''' </summary>
        Public Shared Function IsAlphanumeric(ByVal Text As String, Optional ByVal AllowSpaces As Boolean = False,
                                              Optional ByVal AllowDots As Boolean = False, Optional ByVal AllowStartingWithNumber As Boolean = False) As Integer
            If String.IsNullOrEmpty(Text) Then Return 1
            For Each c As Char In Text
                If Char.IsLetterOrDigit(c) OrElse c = "_"c Then Continue For
                If AllowSpaces AndAlso c = " "c Then Continue For
                If AllowDots AndAlso c = "."c Then Continue For
                Return 1
            Next
            If Not AllowStartingWithNumber AndAlso Char.IsDigit(Text(0)) Then Return 2
            Return 0
        End Function

        ''' <summary>A name that can be used as a file name (invalid characters become "_").</summary>
        Public Shared Function EscapeToSafeFileName(ByVal Name As String) As String
            Dim sb As New StringBuilder(If(Name, ""))
            For Each c In IO.Path.GetInvalidFileNameChars()
                sb.Replace(c, "_"c)
            Next
            Return sb.ToString()
        End Function

        ''' <summary>Units written with their superscripts (m2 becomes m², m3 becomes m³).</summary>
        Public Shared Sub AdaptListWithUnits(ByVal List As List(Of String))
            If List Is Nothing Then Return
            For i As Integer = 0 To List.Count - 1
                Dim s As String = List(i)
                If s Is Nothing Then Continue For
                If s.EndsWith("2") AndAlso s.Length > 1 AndAlso Char.IsLetter(s(s.Length - 2)) Then s = s.Substring(0, s.Length - 1) & "²"
                If s.EndsWith("3") AndAlso s.Length > 1 AndAlso Char.IsLetter(s(s.Length - 2)) Then s = s.Substring(0, s.Length - 1) & "³"
                List(i) = s
            Next
        End Sub

        ' Hard columns of the minutes holding numbers, and the longest texts the others hold.
        Private Shared ReadOnly NumericHardColumns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "Quantity", "QUANTITY_FACTOR", "QuantityFactor", "CostPerUnitMT", "TimePerUnit", "CoefficientMT", "CoefficientWF",
            "LineSellingPricePerUnit", "UnitPrice", "Price", "Weight", "Discount", "Efficiency", "Negotiation"}
        Private Shared ReadOnly TextLengths As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From {
            {"Reference", 50}, {"Manufacturer", 100}, {"Family", 100}, {"Unit", 20}, {"Supplier", 100}, {"UserDefinedField", 255}}

        ''' <summary>
        ''' Checks a value entered in a field of the minutes. Returns the value to store; ErrorText is
        ''' set and Info tells which check failed (numeric value expected, text truncated).
        ''' </summary>
        Public Shared Function FitInField(ByVal Value As String, ByVal FieldName As String, ByRef ErrorText As String, ByRef Info As MessageInfo) As String
            ErrorText = ""
            If Info Is Nothing Then Info = New MessageInfo
            If Value Is Nothing Then Return Value
            If NumericHardColumns.Contains(FieldName) Then
                Dim d As Double
                If Not Double.TryParse(Value, NumberStyles.Any, CultureInfo.CurrentCulture, d) Then
                    ErrorText = FieldName
                    Info.MessageIdx = MessageIndex.MustBeNumeric
                End If
                Return Value
            End If
            Dim maxLength As Integer = 255
            If TextLengths.ContainsKey(FieldName) Then maxLength = TextLengths(FieldName)
            If Value.Length > maxLength Then
                ErrorText = String.Format("The text is longer than {0} characters and was truncated.", maxLength)
                Info.MessageIdx = MessageIndex.TextTruncated
                Info.param1 = maxLength
                Return Value.Substring(0, maxLength)
            End If
            Return Value
        End Function

#End Region

#Region "WBS codes"

        ' A task code (HexIndex) has 8 levels of 3 hexadecimal digits; unused levels are "000".
        Public Const LevelsInTaskCode As Integer = 8
        Public Const DigitsPerLevel As Integer = 3

        ''' <summary>The levels of a task code that are in use ("001002000..." gives "001002").</summary>
        Public Shared Function SignificantPart(ByVal TaskCode As String) As String
            If TaskCode Is Nothing Then Return ""
            Dim code As String = TaskCode
            If code.Length > LevelsInTaskCode * DigitsPerLevel Then code = code.Substring(0, LevelsInTaskCode * DigitsPerLevel)
            Dim level As Integer = SignificantLevel(code)
            Return code.Substring(0, Math.Min(code.Length, level * DigitsPerLevel))
        End Function

        ''' <summary>The number of levels in use of a task code (1 for a first-level task).</summary>
        Public Shared Function SignificantLevel(ByVal TaskCode As String) As Integer
            If TaskCode Is Nothing Then Return 0
            Dim level As Integer = 0
            For i As Integer = 0 To Math.Min(LevelsInTaskCode, TaskCode.Length \ DigitsPerLevel) - 1
                If TaskCode.Substring(i * DigitsPerLevel, DigitsPerLevel) <> "000" Then level = i + 1
            Next
            Return level
        End Function

#End Region

#Region "Names of workbooks"

        ''' <summary>Binds a workbook name to a value: a number, a text, or a date, as the value is.</summary>
        Public Shared Sub WriteName(ByVal Name As IName, ByVal Value As Object, Optional ByVal Format As Ixdaza.CommonApi.FieldFormat = 0)
            If Value Is Nothing OrElse TypeOf Value Is DBNull Then
                WriteNameWithNA(Name)
            ElseIf Format = Ixdaza.CommonApi.FieldFormat.FldString OrElse TypeOf Value Is String AndAlso Not IsNumeric(Value) Then
                WriteNameWithString(Name, CStr(Value))
            ElseIf TypeOf Value Is Date Then
                WriteNameWithValue(Name, CDate(Value).ToOADate(), False)
            Else
                WriteNameWithValue(Name, CDbl(Value), False)
            End If
        End Sub

        ''' <summary>Binds a name to a number; a price is kept with all its decimals.</summary>
        Public Shared Sub WriteNameWithValue(ByVal Name As IName, ByVal Value As Double, ByVal IsPrice As Boolean)
            Name.RefersTo = "=" & Value.ToString("R", CultureInfo.InvariantCulture)
        End Sub

        Public Shared Sub WriteNameWithString(ByVal Name As IName, ByVal Value As String)
            Name.RefersTo = "=""" & If(Value, "").Replace("""", """""") & """"
        End Sub

        Public Shared Sub WriteNameWithNA(ByVal Name As IName)
            Name.RefersTo = "=#N/A"
        End Sub

#End Region

    End Class

End Namespace
