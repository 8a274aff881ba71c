' Compiles macro code into an in-memory assembly through the CodeDom VB or C# providers.
' CompileMacro reads the macro files and rejects them if they contain Run_Macro or Run_Request
' calls or have no entry method. When programming is not licensed, it writes a temp copy of the
' entry file with a notice dialog call. It then resolves references, global imports, embedded
' resources and COM interop assemblies, compiles, and maps error lines in the copy back to the
' original file. CompileMacroForMiniEditor compiles a single VB text. Both store failing errors in
' CompilerErrors and set the caller's error flag, and MsgBoxForCompilation can silence the
' messages.
Imports System.ComponentModel
Imports System.CodeDom.Compiler
Imports System.Runtime.InteropServices.ComTypes
Imports System.Runtime.InteropServices
Imports System.Reflection

Public Class DynamicCompiler

    ''' <summary>
    ''' Used for temp file names and for the general temp directory; when Nothing, temp copies are
    ''' named from Path.GetTempFileName instead.
    ''' </summary>
    Private ReadOnly ixdazaApi As QDAPI.Common

    ''' <summary>
    ''' Holds the Errors collection of the last compile that reported entries, from either method;
    ''' each failure replaces it, and a success leaves it as it was.
    ''' </summary>
    Public Property CompilerErrors As New CodeDom.Compiler.CompilerErrorCollection

    Public Sub New(internalApi As QDAPI.Common)
        Me.ixdazaApi = internalApi
    End Sub

    ''' <summary>
    ''' Returns Nothing when a pre-check fails (forbidden call, no entry point), otherwise the
    ''' CompilerResults, which may hold errors. filesToCompile is changed in place when the notice
    ''' is injected. errorMetWhileCompiling is only ever set to True, never reset, so callers should
    ''' pass it in as False.
    ''' </summary>
    Public Function CompileMacro(macroName As String, macroID As String, macroFolder As String, filesToCompile As String(), macroLanguage As String, pathToDLL As String, linkedLibraries As Dictionary(Of String, String),
                                 entryMethodSignatureVB As String, entryMethodSignatureCsharp As String, compileOptions As CompileOptions, Optional ByRef errorMetWhileCompiling As Boolean = False, Optional avoidLicenseMessage As Boolean = False) As CodeDom.Compiler.CompilerResults

        Dim providerOptions As New Dictionary(Of String, String)
        ' "v4.0" selects the .NET Framework 4 compiler for both providers.
        providerOptions.Add("CompilerVersion", "v4.0")

        Dim CodeDomProvider As CodeDomProvider = Nothing

        ' Only the exact strings "VB.NET" and "C#" pick a provider; elsewhere in this method every
        ' value other than "VB.NET" is handled with the C# signature and options.
        Select Case macroLanguage
            Case "VB.NET"
                CodeDomProvider = New VBCodeProvider(providerOptions)
            Case "C#"
                CodeDomProvider = New Microsoft.CSharp.CSharpCodeProvider(providerOptions)
            Case Else
                MsgBoxForCompilation(compileOptions, My.Resources.LanguageNotSupported, MsgBoxStyle.Critical)
        End Select

        Dim NewParameters As New CodeDom.Compiler.CompilerParameters()
        Dim newResults As CodeDom.Compiler.CompilerResults = Nothing

        ' The API version found here later decides which references FixReferencedLibrariesIfNeeded
        ' adds and whether LorsaTroAPI.dll is referenced.
        Dim UserApiVersion As UserApiVersion = MacroCodeAnalyser.GetUserApiVersionUsedInMacro(MacroFolder, filesToCompile, MacroLanguage)

        Dim EntryPointFileIndex As Integer = -1

        ' verify if forbidden keywords are use in the code text
        Dim CodeTextContainsRunMacroStatementsMessage As String = ""
        ' Each line is trimmed and lower-cased before both checks, so the forbidden-call search
        ' and the entry-point match ignore case and indentation.
        For ifile As Integer = 0 To UBound(filesToCompile)
            Dim srFile As New IO.StreamReader(filesToCompile(ifile))
            Do While srFile.EndOfStream = False
                Dim ftLine As String
                ftLine = srFile.ReadLine.Trim.ToLower()

                ' In this loop, also search for special string in the code (Run_Macro(), Run_Request() calls)
                If CodeTextContainsRunMacroStatementsMessage = "" Then CodeTextContainsRunMacroStatementsMessage = CodeTextContainsRunMacroStatements(ftLine)

                '--------------------- looking for entry point
                Select Case macroLanguage
                    Case "VB.NET"
                        ' Matches the start of the line against the lower-cased signature; for
                        ' example, signature "Public Sub Main(" matches "public sub main(byval
                        ' x)". If several files contain a match, the last one scanned becomes the
                        ' entry file.
                        If Left(ftLine, Len(entryMethodSignatureVB)) <> entryMethodSignatureVB.ToLower Then
                            Continue Do    ' not the entry point
                        End If
                        EntryPointFileIndex = ifile
                        ' we found it; the lines after it are still searched for forbidden calls
                        Continue Do

                    Case Else
                        If Left(ftLine, Len(entryMethodSignatureCsharp)) <> entryMethodSignatureCsharp.ToLower Then
                            Continue Do    ' not the entry point
                        End If
                        EntryPointFileIndex = ifile
                        Continue Do
                End Select

            Loop
            srFile.Close()
        Next

        ' The forbidden-call check runs before the entry-point check, so code with both problems
        ' reports only the forbidden call.
        If CodeTextContainsRunMacroStatementsMessage <> "" Then
            MsgBoxForCompilation(compileOptions, CodeTextContainsRunMacroStatementsMessage, MsgBoxStyle.Critical)
            errorMetWhileCompiling = True
            Return Nothing
        End If

        Dim hasCodeLicense As Boolean = False
        ' The copy of the entry file that takes the notice, the source line after which the notice
        ' lines are written and their number: the errors of the copy are given back at the macro's lines.
        Dim entryPointFile As String = "", noticeCopy As String = "", noticeAfterLine As Integer = 0, noticeLines As Integer = 2
        ' No line matched the signature in any file; nothing is compiled and Nothing is returned.
        If EntryPointFileIndex = -1 Then
            Select Case macroLanguage
                Case "VB.NET"
                    MsgBoxForCompilation(compileOptions, My.Resources.EntryPointMustBeLike & " '" & entryMethodSignatureVB & "'" & vbCrLf & vbCrLf & My.Resources.EntryPointNotFound, MsgBoxStyle.Exclamation)
                Case Else
                    MsgBoxForCompilation(compileOptions, My.Resources.EntryPointMustBeLike & " '" & entryMethodSignatureCsharp & "'" & vbCrLf & vbCrLf & My.Resources.EntryPointNotFound, MsgBoxStyle.Exclamation)
            End Select
            errorMetWhileCompiling = True
            Return Nothing
        Else

            ' The notice is injected only when programming is not licensed and the caller has not
            ' asked to skip the license message.
            If (LorsaTro.Common.LicenseVersion.ProgrammingAllowed() = False) And Not avoidLicenseMessage Then
                ' - I modify in the temp copy the sub main to add the no license message

                Dim newTempSourceFile As String = ""
                Select Case macroLanguage
                    Case "VB.NET"
                        newTempSourceFile = If(ixdazaApi IsNot Nothing, ixdazaApi.GetIxdazaTempFileName(".vb", "QDVtemp_", False), IO.Path.GetTempFileName & ".vb")
                    Case Else
                        newTempSourceFile = If(ixdazaApi IsNot Nothing, ixdazaApi.GetIxdazaTempFileName(".cs", "QDVtemp_", False), IO.Path.GetTempFileName & ".cs")
                End Select

                ' I make a copy of the source file   
                Dim sourceStream As New IO.StreamReader(filesToCompile(EntryPointFileIndex))
                Dim targetStream As New IO.StreamWriter(newTempSourceFile, False)
                ' sourceLine counts lines of the original file, so noticeAfterLine records the
                ' original line after which notice lines were inserted.
                Dim sourceLine As Integer = 0

                Do While sourceStream.EndOfStream = False
                    Dim WriteString2File As String
                    WriteString2File = sourceStream.ReadLine
                    sourceLine += 1
                    ' Each original line is copied before it is checked, so for VB the two notice
                    ' lines land right after the signature line.
                    targetStream.WriteLine(WriteString2File)
                    Select Case macroLanguage
                        Case "VB.NET"

                            If WriteString2File.Trim.StartsWith(entryMethodSignatureVB, StringComparison.OrdinalIgnoreCase) Then
                                ' if the prject does not have license, append a nolicense message call at the begining of the main function
                                targetStream.WriteLine("Dim NoLicenseForm As New QDVUserAPI.NoLicense()")
                                targetStream.WriteLine("NoLicenseForm.ShowDialog()")
                                noticeAfterLine = sourceLine
                            End If

                        Case Else
                            If WriteString2File.Trim.StartsWith(entryMethodSignatureCsharp, StringComparison.OrdinalIgnoreCase) Then
                                ' Searches the trimmed line for "{" only after the signature's
                                ' length; for example, "static void Main() {" finds the brace, and
                                ' the notice lines are written after that whole line.
                                Dim indexOfCurlyBrace = WriteString2File.Trim.IndexOf("{"c, entryMethodSignatureCsharp.Length)

                                ' If there's no character after the entry point function on the same line,
                                ' consider that the first curly brace is on the next line.

                                If indexOfCurlyBrace < 0 Then
                                    ' With the brace on a later line, lines before the brace are
                                    ' copied as they are, and the brace line is split so the
                                    ' notice sits right after the "{".
                                    Do While sourceStream.EndOfStream = False
                                        WriteString2File = sourceStream.ReadLine()
                                        sourceLine += 1
                                        indexOfCurlyBrace = WriteString2File.IndexOf("{"c)

                                        If indexOfCurlyBrace < 0 Then
                                            targetStream.WriteLine(WriteString2File)
                                        Else
                                            ' For example, "  {  x = 1;" becomes "  {", the two
                                            ' notice lines, then "  x = 1;", which is one original
                                            ' line turned into four.
                                            targetStream.WriteLine(WriteString2File.Substring(0, indexOfCurlyBrace + 1))
                                            targetStream.WriteLine("QDVUserAPI.NoLicense NoLicenseForm = new QDVUserAPI.NoLicense();")
                                            targetStream.WriteLine("NoLicenseForm.ShowDialog();")

                                            targetStream.WriteLine(WriteString2File.Substring(indexOfCurlyBrace + 1))
                                            noticeAfterLine = sourceLine
                                            ' The split brace line gives three extra lines (the
                                            ' notice pair plus the remainder on its own line), so
                                            ' later errors shift by three, not two.
                                            noticeLines = 3
                                            Exit Do
                                        End If
                                    Loop
                                Else
                                    targetStream.WriteLine("QDVUserAPI.NoLicense NoLicenseForm = new QDVUserAPI.NoLicense();")
                                    targetStream.WriteLine("NoLicenseForm.ShowDialog();")
                                    noticeAfterLine = sourceLine
                                End If
                            End If
                    End Select

                Loop
                ' Both streams are closed before the compiler reads the copy.
                targetStream.Close()
                sourceStream.Close()
                'set the code to compile
                entryPointFile = filesToCompile(EntryPointFileIndex)
                noticeCopy = newTempSourceFile
                ' The caller's array now names the temp copy instead of the entry file, and it
                ' stays that way after the call.
                filesToCompile(EntryPointFileIndex) = newTempSourceFile
                ' Means the notice was injected, so the IXDAZAUserAPI reference must be added
                ' below.
                hasCodeLicense = True
            End If


            ' I define here specific temp variables because I can change them in the try block
            Try
                ' module search path
                Dim AppPath As String = LorsaTro.Common.CommonUtility.ApplicationStartupPath
                '----------------------------

                Select Case macroLanguage
                    Case "VB.NET"
                        NewParameters.ReferencedAssemblies.Add("Microsoft.VisualBasic.dll")
                    Case Else
                        NewParameters.ReferencedAssemblies.Add("Microsoft.CSharp.dll")
                End Select


                ' Added this part of code to check if some other custom libraries are checked
                Dim CustomLibResolved As New List(Of String)
                If Not IsNothing(linkedLibraries) Then
                    ' Add the checked CustomLibraries
                    For Each kvp As KeyValuePair(Of String, String) In linkedLibraries
                        ' Only the trimmed keys of linkedLibraries name libraries; the values are
                        ' not read here.
                        CustomLibResolved.Add(kvp.Key.Trim)
                    Next
                End If

                ' CompileOptions is a flags value; the And is nonzero only when the FixReferences
                ' bit is set.
                If (compileOptions And CompileOptions.FixReferences) Then
                    ' Verify that "IXDAZAUserAPI" and "VB6_Forms" are added if needed
                    MacroCodeAnalyser.FixReferencedLibrariesIfNeeded(CustomLibResolved, UserApiVersion, False, -1D)
                End If

                If hasCodeLicense = True Then
                    ' The check ignores case, so the user API library is not added twice when it
                    ' is already linked or was added by the fix-up.
                    If Not CustomLibResolved.Contains("IXDAZAUserAPI", StringComparer.OrdinalIgnoreCase) Then
                        CustomLibResolved.Add("IXDAZAUserAPI")
                    End If
                End If


                For Each libelement As String In CustomLibResolved
                    Dim dllName As String = libelement & ".dll"
                    ' Looks in the startup folder first, then in the CLR runtime directory. If
                    ' neither has the file, the bare file name is passed and the compiler resolves
                    ' it from its library path and defaults.
                    Dim dllPath As String = FindLibraryIgnoringCase(AppPath, dllName)
                    If IO.File.Exists(dllPath) Then
                        dllName = dllPath
                    Else
                        dllPath = FindLibraryIgnoringCase(Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory(), dllName)
                        If IO.File.Exists(dllPath) Then dllName = dllPath
                    End If

                    NewParameters.ReferencedAssemblies.Add(dllName)
                Next

                ' Api1 macros always get LorsaTroAPI, even when not linked explicitly.
                If UserApiVersion = UserApiVersion.Api1 AndAlso
                Not CustomLibResolved.Contains("LorsaTroAPI", StringComparer.OrdinalIgnoreCase) Then

                    ' Note: This assembly must have no dependency on IXDAZA assemblies in order to avoid
                    ' the need to load the IXDAZA assemblies in the AppDomain when the user macros
                    ' load the macros responsible for compilation error handling.

                    Dim dllName As String = "LorsaTroAPI.dll"
                    ' Unlike the loop above, only the startup folder is checked and only for the
                    ' exact file name.
                    Dim dllPath As String = IO.Path.Combine(AppPath, dllName)
                    If IO.File.Exists(dllPath) Then
                        dllName = dllPath
                    End If
                    NewParameters.ReferencedAssemblies.Add(dllName)
                End If

                Dim platformString As String = ""

                ' With a debugger attached the output targets x86, otherwise AnyCPU; the string is
                ' spliced in as "/platform:...".
                If System.Diagnostics.Debugger.IsAttached Then
                    platformString = "platform:x86"
                Else
                    platformString = "platform:AnyCPU"
                End If

                If macroLanguage = "VB.NET" Then
                    ' For example, AppPath C:\App gives /libpath:"C:\App" /target:library
                    ' /platform:AnyCPU with a trailing space. VB takes /libpath and C# takes /lib,
                    ' and options added later bring their own leading space.
                    NewParameters.CompilerOptions = "/libpath:" & ControlChars.Quote &
                        AppPath & ControlChars.Quote & " /target:library " &
                        "/" & platformString & " "
                Else
                    NewParameters.CompilerOptions = "/lib:" & ControlChars.Quote &
                        AppPath & ControlChars.Quote & " /target:library " &
                        "/" & platformString & " "
                End If

                NewParameters.GenerateInMemory = True
                ' Warnings off: the callers take any entry of Errors as a failure (obsolete API members in legacy and generated code warn).
                NewParameters.WarningLevel = 0
                ' The output path is set together with GenerateInMemory.
                NewParameters.OutputAssembly = pathToDLL


                Try
                    ' Global imports.

                    Dim globalImportsProcessor As GlobalImportsProcessor = GlobalImportsProcessor.CreateForMacro(macroID, macroFolder)

                    If globalImportsProcessor IsNot Nothing Then
                        Dim globalImports As IEnumerable(Of String) = globalImportsProcessor.ImportedNamespaces

                        If globalImports.Count > 0 Then

                            Dim importedNamespacesAsString As String = ""

                            For Each globalImport As String In globalImports
                                If importedNamespacesAsString.Length > 0 Then
                                    importedNamespacesAsString += ","
                                End If
                                importedNamespacesAsString += globalImport
                            Next

                            ' C# has no /imports option, so global imports only take effect for VB
                            ' macros.
                            If macroLanguage = "VB.NET" Then
                                NewParameters.CompilerOptions += " /imports:" + importedNamespacesAsString
                            End If
                        End If
                    End If

                    ' Both processors stay alive until the compile call has finished and are
                    ' disposed when the block ends.
                    Using resourcesProcessor As EmbeddedResourcesProcessor = EmbeddedResourcesProcessor.CreateForMacro(ixdazaApi, macroID, MacroFolder),
                        comInteropProcessor As ComInteropProcessor = ComInteropProcessor.CreateForMacro(ixdazaApi.GeneralTempDirectory, macroID, MacroFolder)

                        newResults = Nothing

                        ' The first failing stage wins. A failed resource build yields results
                        ' holding only its errors, and that non-Nothing newResults then skips both
                        ' the interop stage and the compile.
                        If Not resourcesProcessor Is Nothing Then
                            ' if embedded resource are bound to the dll, sets them
                            If resourcesProcessor.GenerateBinaryResources = True Then
                                For Each resFileName As String In resourcesProcessor.EmbeddedResourcesCompiled
                                    NewParameters.EmbeddedResources.Add(resFileName)
                                Next
                            Else
                                newResults = New System.CodeDom.Compiler.CompilerResults(New TempFileCollection)
                                newResults.Errors.AddRange(resourcesProcessor.CompilerErrors)
                            End If
                        End If

                        If newResults Is Nothing AndAlso comInteropProcessor IsNot Nothing Then
                            If comInteropProcessor.GenerateInteropAssemblies() Then
                                Dim interopAssembliesAsString As String = ""

                                For Each interopAssembly As InteropAssemblyInfo In comInteropProcessor.ResolvedInteropAssemblies

                                    If interopAssembliesAsString.Trim.Length > 0 Then
                                        interopAssembliesAsString += ","
                                    End If

                                    ' Each interop assembly path is quoted and the paths are
                                    ' comma-joined, for example /link:"a.dll","b.dll", so /link
                                    ' embeds their types.
                                    interopAssembliesAsString += String.Format("""{0}""", interopAssembly.InteropAssemblyFile)
                                Next

                                If interopAssembliesAsString.Trim.Length > 0 Then
                                    NewParameters.CompilerOptions += " /link:" + interopAssembliesAsString
                                End If
                            Else
                                newResults = New System.CodeDom.Compiler.CompilerResults(New TempFileCollection)
                                newResults.Errors.AddRange(comInteropProcessor.CompilerErrors)
                            End If
                        End If

                        If newResults Is Nothing Then
                            ' Reached only when neither the resources stage nor the interop stage
                            ' produced errors.
                            newResults = CodeDomProvider.CompileAssemblyFromFile(NewParameters, filesToCompile)
                        End If
                    End Using

                    ' Count converts to True for any nonzero value, so any entry in Errors counts
                    ' as failure.
                    If newResults.Errors.Count Then
                        For Each compileError As CompilerError In newResults.Errors
                            If hasCodeLicense AndAlso String.Equals(IO.Path.GetFileName(compileError.FileName), IO.Path.GetFileName(noticeCopy), StringComparison.OrdinalIgnoreCase) Then
                                compileError.FileName = entryPointFile
                                If compileError.Line > noticeAfterLine Then compileError.Line = Math.Max(noticeAfterLine, compileError.Line - noticeLines)
                            End If
                        Next
                        CompilerErrors = newResults.Errors
                        errorMetWhileCompiling = True
                        ' Thrown so the Catch below shows the message; newResults keeps its errors
                        ' and is still returned.
                        Throw New Exception($"Compile Errors in {macroName} Macro")
                    End If

                Catch ex As Exception

                    ' The inner exception's message is preferred when it is non-empty.
                    Dim msg = ex.Message
                    If Not IsNothing(ex.InnerException) _
                    AndAlso ex.InnerException.Message <> "" Then
                        msg = ex.InnerException.Message
                    End If


                    ' This handler shows the message without the CannotCompile prefix; the outer
                    ' handler catches failures while setting up references and options, and adds
                    ' that prefix.
                    MsgBoxForCompilation(compileOptions, msg, MsgBoxStyle.Exclamation)
                End Try

            Catch ex As Exception
                Dim msg = ex.Message
                If Not IsNothing(ex.InnerException) _
                AndAlso ex.InnerException.Message <> "" Then
                    msg = ex.InnerException.Message
                End If


                MsgBoxForCompilation(compileOptions, My.Resources.CannotCompile & vbCrLf & vbCrLf & msg, MsgBoxStyle.Exclamation)
            End Try

            ' Results are returned even when they hold errors, so callers must check Errors or
            ' errorMetWhileCompiling, not only Nothing. Nothing also comes back if setup failed
            ' before any results were built.
            Return newResults
        End If

    End Function

    ''' <summary>
    ''' When SilentOnCompilerErrors is set, returns Cancel without showing anything, and
    ''' ReturnResultWhenSilent is not used on that path. Otherwise the message and
    ''' ReturnResultWhenSilent go to QDAPI.Common.MsgBox.
    ''' </summary>
    Private Shared Function MsgBoxForCompilation(compileOptions As CompileOptions, BodyMessage As String, Optional Style As MsgBoxStyle = MsgBoxStyle.Exclamation, Optional Title As String = "",
         Optional ReturnResultWhenSilent As MsgBoxResult = CType(0, MsgBoxResult)) As MsgBoxResult

        If Not (compileOptions And CompileOptions.SilentOnCompilerErrors) = 0 Then
            Return MsgBoxResult.Cancel
        End If

        Return QDAPI.Common.MsgBox(BodyMessage, Style, Title, ReturnResultWhenSilent)
    End Function


    ''' <summary>
    ''' Returns the workbook-access message if the code contains any of the three calls, otherwise
    ''' "". The match is a lower-cased substring, so a name such as "MyGetWorkbook(" or text in a
    ''' comment also matches.
    ''' </summary>
    Private Function CodeTextContainsAccessToWorkbooks(Code As String) As String


        Dim lowerCode As String = Code.ToLower()

        If lowerCode.Contains("GetWorkbook(".ToLower) Then
            Return My.Resources.CodeContainsWorkbookAccess
        ElseIf lowerCode.Contains("GetLockOnWorkbook(".ToLower) Then
            Return My.Resources.CodeContainsWorkbookAccess
        ElseIf lowerCode.Contains("ReleaseLockOnWorkbook(".ToLower) Then
            Return My.Resources.CodeContainsWorkbookAccess
        End If

        Return ""

    End Function

    ''' <summary>
    ''' Same substring test for Run_Request( and Run_Macro(. CompileMacro calls it line by line, and
    ''' CompileMacroForMiniEditor calls it on the whole text.
    ''' </summary>
    Private Function CodeTextContainsRunMacroStatements(Code As String) As String


        Dim lowerCode As String = Code.ToLower()

        If lowerCode.Contains("Run_Request(".ToLower) Then
            Return My.Resources.CodeContainsMacrosCall
        ElseIf lowerCode.Contains("Run_Macro(".ToLower) Then
            Return My.Resources.CodeContainsMacrosCall
        End If

        Return ""

    End Function

    ''' <summary>
    ''' Compiles VB text only, always with Api1 references. Workbook access is rejected every time,
    ''' while Run_Macro and Run_Request are rejected only when ForEvents is False.
    ''' </summary>
    Public Function CompileMacroForMiniEditor(CodeText As String, DLLFullPath As String, ForEvents As Boolean,
                                              ByRef ErrorMetWhileCompiling As Boolean) As CodeDom.Compiler.CompilerResults


        Dim RunMacroString As String = CodeTextContainsRunMacroStatements(CodeText)
        Dim AccessToWorkbooksString As String = CodeTextContainsAccessToWorkbooks(CodeText)

        Dim UserApiVersion As UserApiVersion = UserApiVersion.Api1

        If AccessToWorkbooksString <> "" Then
            QDAPI.Common.MsgBox(AccessToWorkbooksString, MsgBoxStyle.Critical, "", 0)
            ErrorMetWhileCompiling = True
            Return Nothing
        End If

        If ForEvents = False Then
            If RunMacroString <> "" Then
                QDAPI.Common.MsgBox(RunMacroString, MsgBoxStyle.Critical, "", 0)
                ErrorMetWhileCompiling = True
                Return Nothing
            End If
        End If

        Dim providerOptions As New Dictionary(Of String, String)
        providerOptions.Add("CompilerVersion", "v4.0")

        Dim VbProvider As New VBCodeProvider(providerOptions)

        Dim NewParameters As New CodeDom.Compiler.CompilerParameters()
        Dim NewResults As CodeDom.Compiler.CompilerResults = Nothing

        Try
            ' I define here specific temp variables because I can change them in the try block
            Dim tempSource As String = CodeText
            Dim tempDLLFullPath As String = DLLFullPath

            Dim AppPath As String = LorsaTro.Common.CommonUtility.ApplicationStartupPath


            NewParameters.ReferencedAssemblies.Add("Microsoft.VisualBasic.dll")

            ' The list starts empty, so every custom reference here comes from
            ' FixReferencedLibrariesIfNeeded.
            Dim CustomLibResolved As New List(Of String)

            MacroCodeAnalyser.FixReferencedLibrariesIfNeeded(CustomLibResolved, UserApiVersion, True, -1D)

            ' replace the library names with the full path
            For Each libelement As String In CustomLibResolved
                Dim dllName As String = libelement & ".dll"
                ' Only the startup folder is checked, for the exact file name; otherwise the bare
                ' name is left to the compiler's library path.
                Dim dllPath As String = IO.Path.Combine(AppPath, dllName)
                If IO.File.Exists(dllPath) Then
                    dllName = dllPath
                End If

                NewParameters.ReferencedAssemblies.Add(dllName)
            Next

            Dim platformString As String = ""

            If System.Diagnostics.Debugger.IsAttached Then
                platformString = "platform:x86"
            Else
                platformString = "platform:AnyCPU"
            End If

            NewParameters.CompilerOptions = "/libpath:" & ControlChars.Quote &
                AppPath & ControlChars.Quote & " /target:library " &
                "/" & platformString & " "

            NewParameters.GenerateInMemory = True
            ' Warnings off: the callers take any entry of Errors as a failure (obsolete API members in legacy and generated code warn).
            NewParameters.WarningLevel = 0

            ' An empty DLLFullPath leaves OutputAssembly unset, so the assembly exists only in
            ' memory.
            If tempDLLFullPath <> "" Then NewParameters.OutputAssembly = tempDLLFullPath

            Try
                NewResults = VbProvider.CompileAssemblyFromSource(NewParameters, tempSource)

                ' With an output path, errors are recorded and the results returned directly.
                ' Without one, errors throw to the local Catch, which only sets the flag, and the
                ' results are returned at the end.
                If tempDLLFullPath <> "" Then
                    If NewResults.Errors.Count Then
                        CompilerErrors = NewResults.Errors
                        ErrorMetWhileCompiling = True
                    End If
                    Return NewResults
                Else
                    If NewResults.Errors.Count Then
                        CompilerErrors = NewResults.Errors
                        ErrorMetWhileCompiling = True
                        Throw New Exception("Compile Errors")
                    End If
                End If

            Catch ex As Exception
                ErrorMetWhileCompiling = True
            End Try
        Catch ex As Exception
            ' Stop acts as a breakpoint when a debugger is attached; NewResults can still be
            ' Nothing here.
            Stop
        End Try

        Return NewResults

    End Function

    ''' <summary>
    ''' The library of that name in the folder: the file itself, else one whose name differs only in
    ''' case (macro projects keep their library names in lower case; some file systems tell case).
    ''' </summary>
    Private Shared Function FindLibraryIgnoringCase(folder As String, fileName As String) As String
        Dim exact As String = IO.Path.Combine(folder, fileName)
        ' An exact hit, or a folder that does not exist, returns the combined path unchanged, and
        ' the caller's File.Exists check decides what happens next.
        If IO.File.Exists(exact) OrElse Not IO.Directory.Exists(folder) Then Return exact
        For Each candidate As String In IO.Directory.GetFiles(folder)
            If String.Equals(IO.Path.GetFileName(candidate), fileName, StringComparison.OrdinalIgnoreCase) Then Return candidate
        Next
        ' With no match the exact path is returned, and the caller's File.Exists check then fails.
        Return exact
    End Function

End Class
