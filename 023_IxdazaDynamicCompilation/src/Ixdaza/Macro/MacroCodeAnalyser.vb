Imports System.IO
Imports System.Text.RegularExpressions

Namespace Global.Ixdaza.Macro

    ''' <summary>
    ''' Reads the code files of a macro: which user API it is written for (Api1: the legacy
    ''' QDVUserAPI classes; Api2: the Ixdaza.UserApi interfaces), which libraries it must reference,
    ''' and rewrites the calls an older API version allowed.
    ''' </summary>
    Public NotInheritable Class MacroCodeAnalyser

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The namespaces of the user API 2, under their current and their former name.
        ''' </summary>
        Private Shared ReadOnly UserApi2Namespaces As String() = {"ixdaza.userapi", "qdv.userapi"}

        ''' <summary>
        ''' The libraries of the framework every macro is compiled with.
        ''' </summary>
        Private Shared ReadOnly FrameworkLibraries As String() = {"System", "System.Core", "System.Data", "System.Drawing", "System.Windows.Forms", "System.Xml"}

        ''' <summary>
        ''' Api2 when a code file imports or names the Ixdaza.UserApi (formerly Qdv.UserApi) namespace
        ''' outside comments, Api1 otherwise. macroFolder resolves the relative file names.
        ''' </summary>
        Public Shared Function GetUserApiVersionUsedInMacro(macroFolder As String, codeFiles As IEnumerable(Of String), macroLanguage As String) As UserApiVersion
            If codeFiles Is Nothing Then Return UserApiVersion.Api1
            Dim isCsharp As Boolean = String.Equals(macroLanguage, "C#", StringComparison.OrdinalIgnoreCase)
            For Each codeFile As String In codeFiles
                Dim fullPath As String = codeFile
                If Not String.IsNullOrEmpty(macroFolder) AndAlso Not Path.IsPathRooted(fullPath) Then fullPath = Path.Combine(macroFolder, fullPath)
                If Not File.Exists(fullPath) Then Continue For
                For Each codeLine As String In File.ReadLines(fullPath)
                    Dim code As String = RemoveComment(codeLine, isCsharp).ToLowerInvariant()
                    For Each apiNamespace As String In UserApi2Namespaces
                        If code.Contains(apiNamespace) Then Return UserApiVersion.Api2
                    Next
                Next
            Next
            Return UserApiVersion.Api1
        End Function

        ''' <summary>
        ''' Adds to referencedLibraries (library names without ".dll") the libraries a macro of this
        ''' API version needs and lacks: the framework's, SpreadsheetGear, LorsaTroAPI and
        ''' IXDAZAUserAPI; Ixdaza.UserApi for Api2 and for mini macros (whose generated code uses both
        ''' APIs); VB6_Forms for Api1 macros when the application ships it. Names already there, in any
        ''' case, stay as they are. estimateFileVersion (-1: the current one) names the estimate file
        ''' version the macro is written for; the program's libraries keep their names across the
        ''' versions this build reads.
        ''' </summary>
        Public Shared Sub FixReferencedLibrariesIfNeeded(referencedLibraries As IList(Of String), userApiVersion As UserApiVersion, Optional forMiniMacro As Boolean = False, Optional estimateFileVersion As Decimal = -1D)
            If referencedLibraries Is Nothing Then Throw New ArgumentNullException(NameOf(referencedLibraries))

            Dim needed As New List(Of String)(FrameworkLibraries)
            needed.Add("SpreadsheetGear")
            needed.Add("LorsaTroAPI")
            needed.Add("IXDAZAUserAPI")
            If userApiVersion = UserApiVersion.Api2 OrElse forMiniMacro Then
                needed.Add("Ixdaza.UserApi")
            End If
            If userApiVersion = UserApiVersion.Api1 AndAlso File.Exists(Path.Combine(LorsaTro.Common.CommonUtility.ApplicationStartupPath, "VB6_Forms.dll")) Then
                needed.Add("VB6_Forms")
            End If

            For Each library As String In needed
                Dim present As Boolean = False
                For Each referenced As String In referencedLibraries
                    If referenced IsNot Nothing AndAlso String.Equals(referenced.Trim(), library, StringComparison.OrdinalIgnoreCase) Then
                        present = True
                        Exit For
                    End If
                Next
                If Not present Then referencedLibraries.Add(library)
            Next
        End Sub

        ''' <summary>
        ''' The user API once exposed the manager's services as Shared properties
        ''' (IxdazaManager.Environment, formerly QdvManager.Environment, ...); they are instance
        ''' properties now, reached through the calling context. Each such Shared use in the code files
        ''' becomes "context.IxdazaManager.X", where context is the name of the calling-context
        ''' parameter of the file's entry method ("Context" when the file declares none). Files are
        ''' written back only when something changed.
        ''' </summary>
        Public Shared Sub FixQdvManagerStaticPropertiesInMacro(macroFolder As String, codeFiles As IEnumerable(Of String), macroLanguage As String)
            If codeFiles Is Nothing Then Return
            Dim isCsharp As Boolean = String.Equals(macroLanguage, "C#", StringComparison.OrdinalIgnoreCase)
            Dim regexOptions As RegexOptions = If(isCsharp, RegexOptions.None, RegexOptions.IgnoreCase)
            Dim staticUse As New Regex("(?<![\w.])(?:(?:Qdv|Ixdaza)\.UserApi\.)?(?:QdvManager|IxdazaManager)\.(Environment|EstimateFactory|ArticleDatabaseFactory|SetDatabaseFactory|WorksheetManager|ActiveDirectoryManager|ZipFileManager)\b", regexOptions)

            For Each codeFile As String In codeFiles
                Dim fullPath As String = codeFile
                If Not String.IsNullOrEmpty(macroFolder) AndAlso Not Path.IsPathRooted(fullPath) Then fullPath = Path.Combine(macroFolder, fullPath)
                If Not File.Exists(fullPath) Then Continue For

                Dim code As String = File.ReadAllText(fullPath)
                Dim contextName As String = GetContextParameterName(code, isCsharp)
                Dim fixedCode As String = staticUse.Replace(code, Function(m) contextName & ".IxdazaManager." & m.Groups(1).Value)
                If fixedCode <> code Then File.WriteAllText(fullPath, fixedCode, Text.Encoding.UTF8)
            Next
        End Sub

        ''' <summary>
        ''' The name of the parameter typed as a calling context (ICallingContext,
        ''' ICommonCallingContext, IManagementDbCallingContext, ...) in the code, "Context" if none.
        ''' </summary>
        Private Shared Function GetContextParameterName(code As String, isCsharp As Boolean) As String
            Dim match As Match
            If isCsharp Then
                match = Regex.Match(code, "[\w.]*CallingContext\s+(\w+)\s*[,)]")
            Else
                match = Regex.Match(code, "(\w+)\s+As\s+[\w.]*CallingContext\s*[,)]", RegexOptions.IgnoreCase)
            End If
            If match.Success Then Return match.Groups(1).Value
            Return "Context"
        End Function

        ''' <summary>
        ''' The line without its comment (VB: an apostrophe outside a string; C#: "//" outside a
        ''' string).
        ''' </summary>
        Private Shared Function RemoveComment(codeLine As String, isCsharp As Boolean) As String
            Dim inString As Boolean = False
            For i As Integer = 0 To codeLine.Length - 1
                Dim c As Char = codeLine(i)
                If c = """"c Then
                    inString = Not inString
                ElseIf Not inString Then
                    If isCsharp Then
                        If c = "/"c AndAlso i + 1 < codeLine.Length AndAlso codeLine(i + 1) = "/"c Then Return codeLine.Substring(0, i)
                    ElseIf c = "'"c Then
                        Return codeLine.Substring(0, i)
                    End If
                End If
            Next
            Return codeLine
        End Function

    End Class

End Namespace
