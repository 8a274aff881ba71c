Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text

Namespace QDAPI

    ''' <summary>Shared helpers of the API.</summary>
    Public Class CommonFunctions

        ''' <summary>The module (program flavour) the main window runs.</summary>
        Public Enum EQDVModule
            QDV_Main = 0
            QDV = 0
            Main = 0
            MainModule = 0
            LorsaTro = 0
            QuickConvert = 2
            Converter = 2
            QDV_Converter = 2
            InfraStructConverter = 2
            LorsaTroManagement = 3
            QDV_Management = 3
            ManagementDB = 3
            WBS = 4
            QdvDuModule = 5
            Haustechnik = 6
            BV_Handwerk = 7
            BV = 8
            Configuration = 9
            AdminQDV = 10
            CASH = 11
            ProductionQDV = 12
            FDP = 13
            FermetureDuModule = 14
            BordereauBPU = 15
            Estimate = 0
            ConvertBOQ = 2
            Zoom = 16
            QDV_2_Conversion = 2
            QDV_1_Versions_Management = 17
            QDV_4_Projects_Management = 3
        End Enum

        ''' <summary>Versions of the modules, to enable what a version brought.</summary>
        Public Enum ModuleVersion
            v3_0 = 30
            v4_0 = 40
            v5_0 = 50
            v6_0 = 60
            v7_0 = 70
        End Enum

        ''' <summary>Set when the user asked for an update of the program in this session.</summary>
        Public Shared Property UpdateWasRequestedInThisSession As Boolean

        ''' <summary>The levels in use of a task code.</summary>
        Public Shared Function GetSignificantPart(ByVal TaskIndex As String) As String
            Return Common.SignificantPart(TaskIndex)
        End Function

        ''' <summary>The level of a task code (1 for a first-level task).</summary>
        ''' <summary>The level of an item of the WBS (1 = the root), as GetLevel.</summary>
        Public Shared Function GetTaskLevel(ByVal HexIndex As String) As Integer
            Return GetLevel(HexIndex)
        End Function

        Public Shared Function GetLevel(ByVal HexIndex As String) As Integer
            Return Common.SignificantLevel(HexIndex)
        End Function

        ''' <summary>True when the user is an administrator of this computer.</summary>
        Public Shared Function CurrentUserIsAdmin() As Boolean
            Try
                If Environment.OSVersion.Platform = PlatformID.Unix Then Return Environment.UserName = "root"
                Dim identity = Security.Principal.WindowsIdentity.GetCurrent()
                Return New Security.Principal.WindowsPrincipal(identity).IsInRole(Security.Principal.WindowsBuiltInRole.Administrator)
            Catch
                Return False
            End Try
        End Function

        ''' <summary>True in a remote desktop (terminal server) or Citrix session.</summary>
        Public Shared Function IsRunningTSEOrCitrix() As Boolean
            If SystemInformation.TerminalServerSession Then Return True
            Dim sessionName As String = Environment.GetEnvironmentVariable("SESSIONNAME")
            Return sessionName IsNot Nothing AndAlso (sessionName.StartsWith("RDP-", StringComparison.OrdinalIgnoreCase) OrElse sessionName.StartsWith("ICA-", StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>The date and time format of the current culture, as a number format of a cell.</summary>
        Public Shared Function GetDefaultDateTimeFormat() As String
            Dim dtf = CultureInfo.CurrentCulture.DateTimeFormat
            Return dtf.ShortDatePattern & " " & dtf.ShortTimePattern
        End Function

        ''' <summary>Rewrites the separators of a formula (outside its texts): decimal and list separators.</summary>
        Public Shared Function AdaptComaAndSeparatorInFormula(ByVal Formula As String, ByVal FromDecimalSeparator As String, ByVal FromListSeparator As String,
                                                              ByVal ToDecimalSeparator As String, Optional ByVal ToListSeparator As String = ",") As String
            If String.IsNullOrEmpty(Formula) Then Return Formula
            Dim sb As New StringBuilder(Formula.Length)
            Dim inString As Boolean = False
            Dim i As Integer = 0
            While i < Formula.Length
                Dim c As Char = Formula(i)
                If c = """"c Then
                    inString = Not inString
                    sb.Append(c)
                ElseIf Not inString AndAlso FromDecimalSeparator <> "" AndAlso String.CompareOrdinal(Formula, i, FromDecimalSeparator, 0, FromDecimalSeparator.Length) = 0 _
                        AndAlso i > 0 AndAlso Char.IsDigit(Formula(i - 1)) AndAlso i + FromDecimalSeparator.Length < Formula.Length AndAlso Char.IsDigit(Formula(i + FromDecimalSeparator.Length)) Then
                    sb.Append(ToDecimalSeparator)
                    i += FromDecimalSeparator.Length - 1
                ElseIf Not inString AndAlso FromListSeparator <> "" AndAlso String.CompareOrdinal(Formula, i, FromListSeparator, 0, FromListSeparator.Length) = 0 Then
                    sb.Append(ToListSeparator)
                    i += FromListSeparator.Length - 1
                Else
                    sb.Append(c)
                End If
                i += 1
            End While
            Return sb.ToString()
        End Function

        ''' <summary>A text made safe for SQL: quotes doubled; with Trimmed, without leading and trailing spaces.</summary>
        Public Shared Function String2SQL(ByVal Text As String, ByVal Trimmed As Boolean) As String
            Dim s As String = If(Text, "")
            If Trimmed Then s = s.Trim()
            Return s.Replace("'", "''")
        End Function

        ''' <summary>Replaces every occurrence of a text, comparing as asked.</summary>
        Public Shared Function ReplaceString(ByVal Expression As String, ByVal Find As String, ByVal Replacement As String, ByVal Comparison As StringComparison) As String
            If String.IsNullOrEmpty(Expression) OrElse String.IsNullOrEmpty(Find) Then Return Expression
            Dim sb As New StringBuilder
            Dim start As Integer = 0
            Dim pos As Integer = Expression.IndexOf(Find, Comparison)
            While pos >= 0
                sb.Append(Expression, start, pos - start).Append(Replacement)
                start = pos + Find.Length
                pos = Expression.IndexOf(Find, start, Comparison)
            End While
            sb.Append(Expression, start, Expression.Length - start)
            Return sb.ToString()
        End Function

        ''' <summary>The MD5 checksum of a file, in hexadecimal.</summary>
        Public Shared Function GetChecksum(ByVal FullPathToFile As String) As String
            Using md5 As MD5 = MD5.Create(), fs As New IO.FileStream(FullPathToFile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                Return BitConverter.ToString(md5.ComputeHash(fs)).Replace("-", "")
            End Using
        End Function

        Public Shared Function EnsureNotNullString(ByVal Value As Object) As String
            If Value Is Nothing OrElse TypeOf Value Is DBNull Then Return ""
            Return CStr(Value)
        End Function

        ''' <summary>Brings to the front the first window of a program (by process name) whose title contains a text.</summary>
        Public Shared Sub GiveFocusToApplication(ByVal ProcessName As String, ByVal TitlePart As String)
            For Each p In Process.GetProcessesByName(ProcessName)
                Try
                    If p.MainWindowHandle <> IntPtr.Zero AndAlso (TitlePart = "" OrElse p.MainWindowTitle.Contains(TitlePart)) Then
                        Interaction.AppActivate(p.Id)
                        Exit For
                    End If
                Catch
                End Try
            Next
        End Sub

    End Class

    ''' <summary>Number formats of the cells in the culture of the user, and back.</summary>
    Public Class clGlobalization

        Public Shared ReadOnly Property ListSeparator As String
            Get
                Return Common.ListSeparator
            End Get
        End Property

        ''' <summary>A number format written with US separators, in the current culture ("#,##0.00" in French gives "# ##0,00").</summary>
        Public Shared Function FormatNumberToGlobalByReplacing(ByVal NumberFormat As String) As String
            Return SwapFormatSeparators(NumberFormat, ".", ",", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator)
        End Function

        Public Shared Function FormatNumberToUSByReplacing(ByVal NumberFormat As String) As String
            Return SwapFormatSeparators(NumberFormat, CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator, ".", ",")
        End Function

        ''' <summary>A number format of a field's formatting ("#,##0.00", "General"...) in the current culture.</summary>
        Public Shared Function FormatNumberToGlobal(ByVal NumberFormat As String) As String
            Return FormatNumberToGlobalByReplacing(NumberFormat)
        End Function

        ''' <summary>The number format of a field in the current culture; texts and dates keep theirs.</summary>
        Public Shared Function FormatNumberToGlobal(ByVal FieldFormat As Ixdaza.CommonApi.FieldFormat, Optional ByVal NumberFormat As String = "") As String
            If NumberFormat = "" Then
                Select Case FieldFormat
                    Case Ixdaza.CommonApi.FieldFormat.FldInteger : Return "0"
                    Case Ixdaza.CommonApi.FieldFormat.FldDouble : Return FormatNumberToGlobalByReplacing("#,##0.00")
                    Case Ixdaza.CommonApi.FieldFormat.FldDate : Return CommonFunctions.GetDefaultDateTimeFormat()
                    Case Else : Return "General"
                End Select
            End If
            If FieldFormat = Ixdaza.CommonApi.FieldFormat.FldString OrElse FieldFormat = Ixdaza.CommonApi.FieldFormat.FldDate Then Return NumberFormat
            Return FormatNumberToGlobalByReplacing(NumberFormat)
        End Function

        ''' <summary>A number format of the current culture with US separators, to be stored.</summary>
        Public Shared Function FormatNumberToUS(ByVal FieldFormat As Ixdaza.CommonApi.FieldFormat, ByVal NumberFormat As String) As String
            If FieldFormat = Ixdaza.CommonApi.FieldFormat.FldString OrElse FieldFormat = Ixdaza.CommonApi.FieldFormat.FldDate Then Return NumberFormat
            Return FormatNumberToUSByReplacing(NumberFormat)
        End Function

        ''' <summary>Numbers written with a US decimal point, in the current culture (other items are kept).</summary>
        Public Shared Sub FormatNumbersFromListToGlobal(ByVal List As List(Of String))
            If List Is Nothing Then Return
            For i As Integer = 0 To List.Count - 1
                Dim d As Double
                If Double.TryParse(List(i), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then List(i) = d.ToString(CultureInfo.CurrentCulture)
            Next
        End Sub

        ''' <summary>
        ''' The date formats offered to the user, keyed by their number format of a spreadsheet cell (the
        ''' format a date field stores), each with its .NET format of the current culture.
        ''' </summary>
        Public Shared Function GetDateTimeFormatsNative() As Dictionary(Of String, String)
            Dim dtf = CultureInfo.CurrentCulture.DateTimeFormat
            Dim result As New Dictionary(Of String, String)
            For Each native In {dtf.ShortDatePattern, dtf.LongDatePattern, dtf.ShortDatePattern & " " & dtf.ShortTimePattern,
                                dtf.ShortDatePattern & " " & dtf.LongTimePattern, dtf.ShortTimePattern, dtf.YearMonthPattern}
                Dim excel = DateFormatNativeToExcel(native)
                If Not result.ContainsKey(excel) Then result.Add(excel, native)
            Next
            Return result
        End Function

        ''' <summary>The same formats (same keys), each with its number format of a spreadsheet cell.</summary>
        Public Shared Function GetDateTimeFormatsForExcel() As Dictionary(Of String, String)
            Return GetDateTimeFormatsNative().ToDictionary(Function(f) f.Key, Function(f) f.Key)
        End Function

        ''' <summary>A .NET date format as a cell number format: AM/PM for the designator, hours in one case, literal texts in double quotes.</summary>
        Private Shared Function DateFormatNativeToExcel(ByVal native As String) As String
            Return native.Replace("tt", "AM/PM").Replace("H", "h").Replace("'", """")
        End Function

        Private Shared Function SwapFormatSeparators(format As String, fromDecimal As String, fromGroup As String, toDecimal As String, toGroup As String) As String
            If String.IsNullOrEmpty(format) Then Return format
            Const Placeholder As Char = ChrW(1)
            Dim s As String = format.Replace(fromDecimal, Placeholder).Replace(fromGroup, toGroup)
            Return s.Replace(Placeholder, toDecimal)
        End Function

    End Class

    ''' <summary>The colours of the rows of the minutes: by kind of row, group level and colour marking.</summary>
    Public Class clColorMixer

        ''' <summary>The colour of a row from its kind (database row, base, ...), its group level and its marking.</summary>
        Public Shared Function GetColor(ByVal RowKind As DBidx, ByVal Group As GroupIdx, ByVal Marking As ColorIdx) As Color
            Dim baseColor As Color
            Select Case RowKind
                Case DBidx.Base, DBidx.Base2, DBidx.DatabaseItem, DBidx.Norm : baseColor = Color.FromArgb(235, 241, 222)
                Case DBidx.SubContractor, DBidx.SubContractorExit : baseColor = Color.FromArgb(253, 233, 217)
                Case DBidx.Planning : baseColor = Color.FromArgb(220, 230, 241)
                Case DBidx.Nomenclatures : baseColor = Color.FromArgb(242, 242, 242)
                Case Else : baseColor = Color.White
            End Select
            Select Case Group
                Case GroupIdx.Group1, GroupIdx.EstimateGroup01, GroupIdx.Group : baseColor = MixColors(baseColor, Color.FromArgb(197, 217, 241))
                Case GroupIdx.Group2, GroupIdx.EstimateGroup02 : baseColor = MixColors(baseColor, Color.FromArgb(141, 180, 226))
            End Select
            Dim mark As Color = MarkingColor(Marking)
            Return If(mark.IsEmpty, baseColor, MixColors(baseColor, mark))
        End Function

        Private Shared Function MarkingColor(marking As ColorIdx) As Color
            Select Case marking
                Case ColorIdx.Yellow : Return Color.Yellow
                Case ColorIdx.Green : Return Color.LightGreen
                Case ColorIdx.Orange : Return Color.Orange
                Case ColorIdx.Blue : Return Color.LightBlue
                Case ColorIdx.Purple : Return Color.Plum
                Case ColorIdx.Red : Return Color.LightCoral
                Case ColorIdx.Pink : Return Color.Pink
                Case ColorIdx.Black : Return Color.DarkGray
                Case ColorIdx.White : Return Color.White
                Case Else : Return Color.Empty
            End Select
        End Function

        ''' <summary>The average of two colours (the second one defaults to white).</summary>
        Public Shared Function MixColors(ByVal First As Color, Optional ByVal Second As Color = Nothing) As Color
            If Second.IsEmpty Then Second = Color.White
            If First.IsEmpty Then Return Second
            Return Color.FromArgb((CInt(First.R) + Second.R) \ 2, (CInt(First.G) + Second.G) \ 2, (CInt(First.B) + Second.B) \ 2)
        End Function

    End Class

    ''' <summary>Places the windows of the program where the user left them, on a visible screen.</summary>
    Public Class IXDAZASettingsUtility

        ''' <summary>Moves a window to a position, or to the primary screen when the position is off every screen.</summary>
        Public Shared Sub SetWindowLocationSafely(ByVal Window As Form, ByVal Left As Integer, ByVal Top As Integer)
            Dim target As New Rectangle(Left, Top, Math.Max(Window.Width, 50), Math.Max(Window.Height, 50))
            Dim visible As Boolean = Screen.AllScreens.Any(Function(s) s.WorkingArea.IntersectsWith(target))
            If visible Then
                Window.Location = New Point(Left, Top)
            Else
                Dim area = Screen.PrimaryScreen.WorkingArea
                Window.Location = New Point(area.Left + Math.Max(0, (area.Width - Window.Width) \ 2), area.Top + Math.Max(0, (area.Height - Window.Height) \ 2))
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Texts in several languages kept in one string: the default text, then "{CODE}text" for each
    ''' language, for example "Price{FR}Prix{DE}Preis".
    ''' </summary>
    Public Class LocaliseUserSettingsAPI

        ''' <summary>The language of the user interface (two-letter code, upper case).</summary>
        Public Shared ReadOnly Property CurrentLanguage As String
            Get
                Dim code As String = ""
                Try
                    code = Common.SingleAPI().CommonSettings.UserInterfaceLanguageCode
                Catch
                End Try
                If code = "" Then code = CultureInfo.CurrentUICulture.TwoLetterISOLanguageName
                Return code.ToUpperInvariant()
            End Get
        End Property

        Private Shared Function Split(text As String) As KeyValuePair(Of String, List(Of KeyValuePair(Of String, String)))
            Dim parts As New List(Of KeyValuePair(Of String, String))
            Dim s As String = If(text, "")
            Dim first As Integer = s.IndexOf("{"c)
            Dim defaultText As String = If(first < 0, s, s.Substring(0, first))
            While first >= 0
                Dim close As Integer = s.IndexOf("}"c, first)
                If close < 0 Then Exit While
                Dim code As String = s.Substring(first + 1, close - first - 1).ToUpperInvariant()
                Dim nextOpen As Integer = s.IndexOf("{"c, close)
                Dim value As String = If(nextOpen < 0, s.Substring(close + 1), s.Substring(close + 1, nextOpen - close - 1))
                parts.Add(New KeyValuePair(Of String, String)(code, value))
                first = nextOpen
            End While
            Return New KeyValuePair(Of String, List(Of KeyValuePair(Of String, String)))(defaultText, parts)
        End Function

        ''' <summary>The text of a language; the default text when the language has none (or is empty).</summary>
        Public Shared Function GetExactStringFromMultiLanguage(ByVal MultiLanguageText As String, Optional ByVal LanguageCode As String = "") As String
            Dim p = Split(MultiLanguageText)
            If LanguageCode <> "" Then
                For Each kvp In p.Value
                    If kvp.Key = LanguageCode.ToUpperInvariant() Then Return kvp.Value
                Next
            End If
            Return p.Key
        End Function

        ''' <summary>The text of a language; with OnlyThatLanguage, "" when the language has none.</summary>
        Public Shared Function GetLocalizedStringFromMultiLanguage(ByVal MultiLanguageText As String, ByVal LanguageCode As String, ByVal OnlyThatLanguage As Boolean) As String
            Dim p = Split(MultiLanguageText)
            For Each kvp In p.Value
                If kvp.Key = If(LanguageCode, "").ToUpperInvariant() Then Return kvp.Value
            Next
            Return If(OnlyThatLanguage, "", p.Key)
        End Function

        ''' <summary>Sets the text of a language in a multi-language string; an empty language (or AsDefault) sets the default text.</summary>
        Public Shared Function WriteLocalizedStringToMultiLanguage(ByVal Text As String, ByVal MultiLanguageText As String, Optional ByVal LanguageCode As String = "", Optional ByVal AsDefault As Boolean = False) As String
            Dim p = Split(MultiLanguageText)
            Dim defaultText As String = p.Key
            Dim parts = p.Value
            Dim code As String = If(LanguageCode, "").ToUpperInvariant()
            If code = "" OrElse AsDefault AndAlso defaultText = "" Then
                defaultText = Text
            Else
                Dim found As Boolean = False
                For i As Integer = 0 To parts.Count - 1
                    If parts(i).Key = code Then parts(i) = New KeyValuePair(Of String, String)(code, Text) : found = True
                Next
                If Not found Then parts.Add(New KeyValuePair(Of String, String)(code, Text))
                If defaultText = "" Then defaultText = Text
            End If
            Dim sb As New StringBuilder(defaultText)
            For Each kvp In parts
                sb.Append("{").Append(kvp.Key).Append("}").Append(kvp.Value)
            Next
            Return sb.ToString()
        End Function

    End Class

End Namespace
