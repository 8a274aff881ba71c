Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' The code of one event in the events macro of a macro owner. All events of an owner are kept in
''' one unified macro (one file, one compiled dll): each event is a block run when the macro is
''' called for that event,
'''   If EventName = "On_Open_Estimate" Then
'''   ...the event's code...
'''   End If 'Event On_Open_Estimate
''' EventName is the parameter of the events macro's entry method.
''' </summary>
Friend Class EventMacro

    Private Const HeaderFormat As String = "If EventName = ""{0}"" Then"
    Private Const FooterFormat As String = "End If 'Event {0}"

    Private Shared ReadOnly HeaderPattern As New Regex("^\s*If\s+EventName\s*=\s*""(?<name>[^""]+)""\s+Then\s*$", RegexOptions.IgnoreCase)
    Private Shared ReadOnly FooterPattern As New Regex("^\s*End\s+If\s*'\s*Event\s+(?<name>\S+)\s*$", RegexOptions.IgnoreCase)

    ''' <summary>
    ''' The canonical name of the event ("On_Open_Estimate"), the resource key without "event_".
    ''' </summary>
    Public ReadOnly Property EventName As String

    ''' <summary>
    ''' The code of the event, in the English mini language.
    ''' </summary>
    Public Property Code As String

    ''' <summary>
    ''' Where the event's code starts in the unified macro it was read from: Y is the zero-based
    ''' line of its first code line (one line after its block header), X the column (always 0).
    ''' Empty for an event that was not read from a unified macro.
    ''' </summary>
    Public Property CodeOffset As Point = Point.Empty

    Public Sub New(eventName As String, code As String)
        Me.EventName = eventName
        Me.Code = If(code, "")
    End Sub

    ''' <summary>
    ''' True when the event has code of its own: a line that is neither empty nor a comment (the
    ''' placeholder of a new event is a comment).
    ''' </summary>
    Public ReadOnly Property IsDefined As Boolean
        Get
            For Each line As String In SplitLines(Code)
                Dim trimmed As String = line.Trim()
                If trimmed = "" Then Continue For
                If trimmed.StartsWith("'") OrElse trimmed.StartsWith("REM ", StringComparison.OrdinalIgnoreCase) Then Continue For
                Return True
            Next
            Return False
        End Get
    End Property

    Private Shared Function SplitLines(text As String) As String()
        If String.IsNullOrEmpty(text) Then Return New String() {}
        Return text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(New Char() {CChar(vbLf)})
    End Function

    ''' <summary>
    ''' One text holding every event of the dictionary as its block, in the dictionary's order. The
    ''' CodeOffset of each event is set to where its code lands in that text.
    ''' </summary>
    Public Shared Function GenerateUnifiedEventsMacro(eventMacros As IDictionary(Of String, EventMacro)) As String
        Dim result As New StringBuilder
        Dim lineIndex As Integer = 0
        If eventMacros Is Nothing Then Return ""
        For Each entry As KeyValuePair(Of String, EventMacro) In eventMacros
            Dim name As String = entry.Key
            Dim macro As EventMacro = entry.Value
            result.AppendLine(String.Format(HeaderFormat, name))
            lineIndex += 1
            If macro IsNot Nothing Then
                macro.CodeOffset = New Point(0, lineIndex)
                Dim codeText As String = If(macro.Code, "")
                ' Trailing line breaks of the code are not kept: the footer follows its last line.
                For Each line As String In SplitLines(codeText.TrimEnd(CChar(vbCr), CChar(vbLf)))
                    result.AppendLine(line)
                    lineIndex += 1
                Next
            End If
            result.AppendLine(String.Format(FooterFormat, name))
            lineIndex += 1
        Next
        Return result.ToString()
    End Function

    ''' <summary>
    ''' Reads the blocks of a unified events macro back, keyed by event name. Text outside the
    ''' blocks is ignored; a block without its closing line ends the reading. A text with no block
    ''' gives an empty dictionary.
    ''' </summary>
    Public Shared Function ParseUnifiedEventsMacro(code As String) As Dictionary(Of String, EventMacro)
        Dim result As New Dictionary(Of String, EventMacro)
        Dim lines As String() = SplitLines(code)
        Dim i As Integer = 0
        While i < lines.Length
            Dim header As Match = HeaderPattern.Match(lines(i))
            If Not header.Success Then
                i += 1
                Continue While
            End If
            Dim name As String = header.Groups("name").Value
            Dim firstLine As Integer = i + 1
            Dim lastLine As Integer = -1
            For j As Integer = firstLine To lines.Length - 1
                Dim footer As Match = FooterPattern.Match(lines(j))
                If footer.Success AndAlso String.Equals(footer.Groups("name").Value, name, StringComparison.OrdinalIgnoreCase) Then
                    lastLine = j
                    Exit For
                End If
            Next
            If lastLine < 0 Then Exit While

            Dim body As New List(Of String)
            For j As Integer = firstLine To lastLine - 1
                body.Add(lines(j))
            Next
            Dim macro As New EventMacro(name, String.Join(vbCrLf, body))
            macro.CodeOffset = New Point(0, firstLine)
            If Not result.ContainsKey(name) Then result.Add(name, macro)
            i = lastLine + 1
        End While
        Return result
    End Function

End Class
