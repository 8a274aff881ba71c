Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Shared helpers used by every part: error handling and logging, the program folder, screen
''' placement, names and identifiers, spreadsheet column letters, Excel dates, checksums.
''' The file, temporary-file, registry and workbook helpers are in the other CommonUtility files.
''' </summary>
Partial Public NotInheritable Class CommonUtility

    Private Sub New()
    End Sub

#Region "Errors and log"

    ''' <summary>
    ''' Name of the log file written in the temporary QDVTempFiles folder.
    ''' </summary>
    Private Const LogFileName As String = "QDVLog.txt"
    Private Shared ReadOnly _logLock As New Object

    ''' <summary>
    ''' Reports an exception caught by a caller: it is always written to the log, with the caller's
    ''' context text, and shown to the user when showMessage is set. Nothing is rethrown, so this
    ''' can run in cleanup code.
    ''' </summary>
    Public Shared Sub HandleGeneralError(ex As Exception, Optional showMessage As Boolean = True, Optional context As String = "")
        If ex Is Nothing Then Exit Sub
        Dim text As String = If(String.IsNullOrEmpty(context), ex.Message, context & ": " & ex.Message)
        WriteToLog(text & Environment.NewLine & ex.ToString())
        If showMessage Then
            Try
                MessageBox.Show(text, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Catch
                ' No message box can be shown (no desktop): the log entry is kept.
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Appends a time-stamped line to the log file. Failures to write are ignored so that logging
    ''' never stops the program.
    ''' </summary>
    Public Shared Sub WriteToLog(text As String)
        Try
            SyncLock _logLock
                Dim folder As String = AlternateTempPathWithSubDir("QDVTempFiles")
                File.AppendAllText(Path.Combine(folder, LogFileName), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & text & Environment.NewLine)
            End SyncLock
            Trace.WriteLine(text)
        Catch
        End Try
    End Sub

#End Region

#Region "Performance measurement"

    ''' <summary>
    ''' Measurements shorter than this are not written to the log unless ignoreLimit is set.
    ''' </summary>
    Private Const MeasurePerformanceLimitInMilliseconds As Long = 500
    Private Shared ReadOnly _stopWatches As New Dictionary(Of Integer, Stopwatch)
    Private Shared _nextStopWatchID As Integer = 0

    ''' <summary>
    ''' Starts a stopwatch and returns its number, to be passed to EndMeasurePerformance.
    ''' </summary>
    Public Shared Function StartMeasurePerformance() As Integer
        SyncLock _stopWatches
            _nextStopWatchID += 1
            _stopWatches(_nextStopWatchID) = Stopwatch.StartNew()
            Return _nextStopWatchID
        End SyncLock
    End Function

    ''' <summary>
    ''' Stops the stopwatch started by StartMeasurePerformance and logs the elapsed time with desc.
    ''' An unknown number is ignored.
    ''' </summary>
    Public Shared Sub EndMeasurePerformance(idx As Integer, desc As String, Optional ignoreLimit As Boolean = False)
        Dim watch As Stopwatch = Nothing
        SyncLock _stopWatches
            If Not _stopWatches.TryGetValue(idx, watch) Then Exit Sub
            _stopWatches.Remove(idx)
        End SyncLock
        watch.Stop()
        If ignoreLimit OrElse watch.ElapsedMilliseconds >= MeasurePerformanceLimitInMilliseconds Then
            WriteToLog(String.Format("{0} ms: {1}", watch.ElapsedMilliseconds, desc))
        End If
    End Sub

#End Region

#Region "Program"

    ''' <summary>
    ''' The folder of the running program (the entry executable), without a trailing separator.
    ''' </summary>
    Public Shared Function ApplicationStartupPath() As String
        Dim entry As Assembly = If(Assembly.GetEntryAssembly(), Assembly.GetExecutingAssembly())
        Return Path.GetDirectoryName(entry.Location).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' True when the user asked, at the last start, to see what is new in this version: the
    ''' registry value "WhatsNew" is set by the installer or the update tool and read once.
    ''' </summary>
    Public Shared Function WhatsNewWasClicked() As Boolean
        Dim value As Object = AccessRegistry.ReadAKey("WhatsNew")
        If value Is Nothing Then Return False
        AccessRegistry.WriteAKey("WhatsNew", 0, AccessRegistry.DataType.REG_DWORD)
        Return CBool(String2Integer(value.ToString()) <> 0)
    End Function

    ''' <summary>
    ''' Waits the given number of milliseconds while the window messages keep being processed.
    ''' </summary>
    Public Shared Sub waittick(milliseconds As Integer)
        Dim watch As Stopwatch = Stopwatch.StartNew()
        While watch.ElapsedMilliseconds < milliseconds
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>
    ''' Moves and, if needed, shrinks the bounds so that the window lies on the screen that
    ''' contains most of it (the nearest one when none does).
    ''' </summary>
    Public Shared Function ConstrainToScreen(bounds As Rectangle) As Rectangle
        Dim area As Rectangle = Screen.GetWorkingArea(bounds)
        Dim result As Rectangle = bounds
        If result.Width > area.Width Then result.Width = area.Width
        If result.Height > area.Height Then result.Height = area.Height
        If result.Right > area.Right Then result.X = area.Right - result.Width
        If result.Bottom > area.Bottom Then result.Y = area.Bottom - result.Height
        If result.X < area.Left Then result.X = area.Left
        If result.Y < area.Top Then result.Y = area.Top
        Return result
    End Function

#End Region

#Region "Names and identifiers"

    Private Shared ReadOnly VariableNamePattern As New Regex("^[A-Za-z_][A-Za-z0-9_]*$")
    Private Shared ReadOnly DbIdentifierPattern As New Regex("^[A-Za-z0-9_]+$")

    ''' <summary>
    ''' Words of Visual Basic and C# that cannot name a variable or a module.
    ''' </summary>
    Private Shared ReadOnly ReservedWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "addhandler", "addressof", "alias", "and", "andalso", "as", "boolean", "byref", "byte", "byval", "call", "case", "catch",
        "cbool", "cbyte", "cchar", "cdate", "cdbl", "cdec", "char", "cint", "class", "clng", "cobj", "const", "continue", "csbyte",
        "cshort", "csng", "cstr", "ctype", "cuint", "culng", "cushort", "date", "decimal", "declare", "default", "delegate", "dim",
        "directcast", "do", "double", "each", "else", "elseif", "end", "endif", "enum", "erase", "error", "event", "exit", "false",
        "finally", "for", "friend", "function", "get", "gettype", "global", "gosub", "goto", "handles", "if", "implements",
        "imports", "in", "inherits", "integer", "interface", "is", "isnot", "let", "lib", "like", "long", "loop", "me", "mod",
        "module", "mustinherit", "mustoverride", "mybase", "myclass", "namespace", "narrowing", "new", "next", "not", "nothing",
        "notinheritable", "notoverridable", "object", "of", "on", "operator", "option", "optional", "or", "orelse", "overloads",
        "overridable", "overrides", "paramarray", "partial", "private", "property", "protected", "public", "raiseevent",
        "readonly", "redim", "rem", "removehandler", "resume", "return", "sbyte", "select", "set", "shadows", "shared", "short",
        "single", "static", "step", "stop", "string", "structure", "sub", "synclock", "then", "throw", "to", "true", "try",
        "trycast", "typeof", "uinteger", "ulong", "ushort", "using", "variant", "wend", "when", "while", "widening", "with",
        "withevents", "writeonly", "xor",
        "abstract", "base", "bool", "break", "checked", "decimal", "delegate", "explicit", "extern", "fixed", "float", "foreach",
        "implicit", "int", "internal", "lock", "null", "out", "override", "params", "readonly", "ref", "sealed", "sizeof",
        "stackalloc", "static", "struct", "switch", "this", "typeof", "uint", "unchecked", "unsafe", "ushort", "virtual", "void",
        "volatile"}

    ''' <summary>
    ''' True when name can be used as a variable (or module) name in a macro: a letter or an
    ''' underscore first, then letters, digits and underscores, and no reserved word. With
    ''' showMessage the user is told why a name is refused.
    ''' </summary>
    Public Shared Function CanNameBeUsedToNameAVariable(name As String, Optional showMessage As Boolean = False) As Boolean
        Dim reason As String = ""
        If String.IsNullOrEmpty(name) OrElse Not VariableNamePattern.IsMatch(name) OrElse name = "_" Then
            reason = String.Format("The name '{0}' must begin with a letter or an underscore and contain only letters, digits and underscores.", name)
        ElseIf ReservedWords.Contains(name) Then
            reason = String.Format("The name '{0}' is a reserved word.", name)
        End If
        If reason = "" Then Return True
        If showMessage Then MessageBox.Show(reason, "Invalid name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return False
    End Function

    ''' <summary>
    ''' Same rule as CanNameBeUsedToNameAVariable; a name must also not look like a cell reference
    ''' (for example "AB12"), because it names a variable used in formulas.
    ''' </summary>
    Public Shared Function IsValidName2(name As String, Optional showMessage As Boolean = False) As Boolean
        If Not CanNameBeUsedToNameAVariable(name, showMessage) Then Return False
        If Regex.IsMatch(name, "^[A-Za-z]{1,3}[0-9]+$") Then
            If showMessage Then MessageBox.Show(String.Format("The name '{0}' looks like a cell reference.", name), "Invalid name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Table, column and index names are written into SQL text, so they may contain only letters,
    ''' digits and underscores.
    ''' </summary>
    Public Shared Function IsValidDbIdentifier(identifier As String) As Boolean
        Return Not String.IsNullOrEmpty(identifier) AndAlso DbIdentifierPattern.IsMatch(identifier)
    End Function

    ''' <summary>
    ''' Replaces each character that is not allowed in a file name by replacement ("" removes it).
    ''' </summary>
    Public Shared Function RemoveInvalidFileNameChars(fileName As String, replacement As String) As String
        If fileName Is Nothing Then Return ""
        Dim builder As New StringBuilder(fileName.Length)
        Dim invalid As Char() = Path.GetInvalidFileNameChars()
        For Each c As Char In fileName
            If Array.IndexOf(invalid, c) >= 0 OrElse c = "\"c OrElse c = "/"c OrElse c = ":"c OrElse c = "*"c OrElse c = "?"c OrElse c = """"c OrElse c = "<"c OrElse c = ">"c OrElse c = "|"c Then
                builder.Append(replacement)
            Else
                builder.Append(c)
            End If
        Next
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' True for texts that a cell shows as a link: web and file addresses and e-mail addresses.
    ''' </summary>
    Public Shared Function IsHyperLink(text As String) As Boolean
        If String.IsNullOrEmpty(text) Then Return False
        Dim value As String = text.Trim().ToLowerInvariant()
        If value.Contains(" ") OrElse value.Contains(vbLf) Then Return False
        Return value.StartsWith("http://") OrElse value.StartsWith("https://") OrElse value.StartsWith("ftp://") OrElse
               value.StartsWith("file://") OrElse value.StartsWith("mailto:") OrElse value.StartsWith("www.") OrElse
               value.StartsWith("\\") OrElse Regex.IsMatch(value, "^[^@\s]+@[^@\s]+\.[a-z]{2,}$")
    End Function

#End Region

#Region "Numbers, dates and columns"

    ''' <summary>
    ''' Column letters of a zero-based column index: 0 gives "A", 25 "Z", 26 "AA".
    ''' </summary>
    Public Shared Function GetSpreadsheetLetters(column As Integer) As String
        Dim letters As String = ""
        Dim value As Integer = column + 1
        While value > 0
            Dim remainder As Integer = (value - 1) Mod 26
            letters = ChrW(AscW("A"c) + remainder) & letters
            value = (value - remainder - 1) \ 26
        End While
        Return letters
    End Function

    ''' <summary>
    ''' Zero-based column index of column letters: "A" gives 0, "AA" 26. Other characters than
    ''' letters are ignored, so "$AB" gives 27.
    ''' </summary>
    Public Shared Function GetColumnAsNumber(columnLetters As String) As Integer
        Dim value As Integer = 0
        For Each c As Char In If(columnLetters, "").ToUpperInvariant()
            If c >= "A"c AndAlso c <= "Z"c Then value = value * 26 + (AscW(c) - AscW("A"c) + 1)
        Next
        Return value - 1
    End Function

    ''' <summary>
    ''' Converts an Excel serial date (days since 1899-12-30, the fraction being the time of day).
    ''' </summary>
    Public Shared Function FromExcelDate(excelDate As Double) As DateTime
        Return DateTime.FromOADate(excelDate)
    End Function

    ''' <summary>
    ''' MD5 checksum of the bytes, as upper-case hexadecimal text.
    ''' </summary>
    Public Shared Function GetChecksum(bytes As Byte()) As String
        Using md5Algorithm As MD5 = MD5.Create()
            Return BitConverter.ToString(md5Algorithm.ComputeHash(If(bytes, New Byte() {}))).Replace("-", "")
        End Using
    End Function

    Private Shared Function String2Integer(text As String) As Integer
        Dim value As Integer
        If Integer.TryParse(text, value) Then Return value
        Return 0
    End Function

#End Region

End Class
