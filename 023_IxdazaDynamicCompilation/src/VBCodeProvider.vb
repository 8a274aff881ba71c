' Stands in for the Visual Basic compiler that Microsoft.VisualBasic.VBCodeProvider runs: under mono that
' provider calls vbnc, which is not there. This provider keeps the framework's code generation and
' compiles in process with Roslyn (Microsoft.CodeAnalysis.VisualBasic), taking the same
' CompilerParameters and command-line options as vbc and giving back CodeDom CompilerResults.
Imports System.CodeDom.Compiler
Imports System.IO
Imports System.Linq
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.Text
Imports Microsoft.CodeAnalysis.VisualBasic

''' <summary>
''' Visual Basic CodeDom provider whose compiler is Roslyn in process. Friend, so that inside this
''' assembly it answers for VBCodeProvider while other parts keep the framework's.
''' </summary>
Friend Class VBCodeProvider
    Inherits Microsoft.VisualBasic.VBCodeProvider

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The options reach only the inherited code generation; Compile never reads them.
    ''' </summary>
    Public Sub New(providerOptions As IDictionary(Of String, String))
        MyBase.New(providerOptions)
    End Sub

    Public Overrides Function CompileAssemblyFromFile(options As CompilerParameters, ParamArray fileNames() As String) As CompilerResults
        If options Is Nothing Then Throw New ArgumentNullException(NameOf(options))
        If fileNames Is Nothing Then Throw New ArgumentNullException(NameOf(fileNames))
        ' Files are compiled in place; nothing is copied or rewritten first.
        Return Compile(options, fileNames)
    End Function

    Public Overrides Function CompileAssemblyFromSource(options As CompilerParameters, ParamArray sources() As String) As CompilerResults
        If options Is Nothing Then Throw New ArgumentNullException(NameOf(options))
        If sources Is Nothing Then Throw New ArgumentNullException(NameOf(sources))
        ' As CodeDom does, each source is written to a temporary file that the errors then name.
        Dim fileNames(sources.Length - 1) As String
        For i As Integer = 0 To sources.Length - 1
            ' With two sources this registers "<base>.0.vb" and "<base>.1.vb" with TempFiles. They
            ' are deleted along with it unless KeepFiles is set.
            fileNames(i) = options.TempFiles.AddExtension(i.ToString() & ".vb")
            File.WriteAllText(fileNames(i), sources(i), System.Text.Encoding.UTF8)
        Next
        Return Compile(options, fileNames)
    End Function

    ''' <summary>
    ''' Builds the vbc command line from the parameters, parses it with Roslyn's own parser, compiles
    ''' and writes the assembly, then loads it when GenerateInMemory is set.
    ''' </summary>
    Private Function Compile(options As CompilerParameters, fileNames() As String) As CompilerResults
        Dim results As New CompilerResults(options.TempFiles)

        Dim outputFile As String = options.OutputAssembly
        If String.IsNullOrEmpty(outputFile) Then
            ' keepFile is Not GenerateInMemory. A temporary assembly the caller gets by path
            ' survives, while one loaded into memory at the end is removed with the temp files.
            outputFile = options.TempFiles.AddExtension(If(options.GenerateExecutable, "exe", "dll"), Not options.GenerateInMemory)
        End If

        Dim commandLine As New List(Of String)
        commandLine.Add(If(options.GenerateExecutable, "/target:exe", "/target:library"))
        commandLine.Add("/out:" & outputFile)
        If options.IncludeDebugInformation Then commandLine.Add("/debug:full")
        If options.TreatWarningsAsErrors Then commandLine.Add("/warnaserror+")
        If options.WarningLevel = 0 Then commandLine.Add("/nowarn")
        If Not String.IsNullOrEmpty(options.MainClass) Then commandLine.Add("/main:" & options.MainClass)
        If Not String.IsNullOrEmpty(options.Win32Resource) Then commandLine.Add("/win32resource:" & options.Win32Resource)
        For Each reference As String In options.ReferencedAssemblies
            commandLine.Add("/r:" & reference)
        Next
        For Each resource As String In options.EmbeddedResources
            commandLine.Add("/resource:" & resource)
        Next
        For Each resource As String In options.LinkedResources
            commandLine.Add("/linkresource:" & resource)
        Next
        If Not String.IsNullOrEmpty(options.CompilerOptions) Then
            ' Split honouring quotes, so a quoted path with spaces stays one argument. These
            ' switches come after the generated ones.
            commandLine.AddRange(CommandLineParser.SplitCommandLineIntoArguments(options.CompilerOptions, False))
        End If
        commandLine.AddRange(fileNames)
        ' Echoes the equivalent vbc invocation, as CodeDom's own provider reports it in Output.
        results.Output.Add("vbc " & String.Join(" ", commandLine))

        ' The runtime directory serves as the SDK directory that Roslyn's parser and
        ' ResolveReferences use for framework libraries such as mscorlib.
        Dim sdkDirectory As String = Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory()
        ' Relative source and reference paths resolve against the current directory.
        Dim arguments As VisualBasicCommandLineArguments = VisualBasicCommandLineParser.Default.Parse(commandLine, Environment.CurrentDirectory, sdkDirectory, Nothing)

        ' Command-line errors, such as an unknown switch, seed the diagnostics. Any of them stops
        ' compilation further down.
        Dim diagnostics As New List(Of Diagnostic)(arguments.Errors)
        Dim references As List(Of MetadataReference) = ResolveReferences(arguments, sdkDirectory, results)

        Dim syntaxTrees As New List(Of SyntaxTree)
        For Each sourceFile As CommandLineSourceFile In arguments.SourceFiles
            Try
                ' FileShare.ReadWrite lets a source still held open for writing elsewhere be read.
                Using stream As New FileStream(sourceFile.Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    Dim text As SourceText = SourceText.From(stream, System.Text.Encoding.UTF8)
                    syntaxTrees.Add(VisualBasicSyntaxTree.ParseText(text, arguments.ParseOptions, sourceFile.Path))
                End Using
            Catch ex As IOException
                ' An unreadable source becomes a BC2001 error. That error also prevents the
                ' compile step.
                results.Errors.Add(New CompilerError(sourceFile.Path, 0, 0, "BC2001", ex.Message))
            End Try
        Next

        ' Warnings alone do not block the compile; an error-severity diagnostic or a recorded
        ' error does.
        If diagnostics.All(Function(d) d.Severity <> DiagnosticSeverity.Error) AndAlso results.Errors.Count = 0 Then
            Dim assemblyName As String = Path.GetFileNameWithoutExtension(outputFile)
            ' The assembly name is the output file name without its extension: "C:\t\ab12.dll"
            ' gives "ab12".
            Dim compilation As VisualBasicCompilation = VisualBasicCompilation.Create(assemblyName, syntaxTrees, references, arguments.CompilationOptions)
            Dim emitted As Emit.EmitResult = Nothing
            Try
                Using peStream As New FileStream(outputFile, FileMode.Create, FileAccess.Write)
                    Dim pdbStream As Stream = Nothing
                    If options.IncludeDebugInformation Then
                        Dim pdbFile As String = Path.ChangeExtension(outputFile, ".pdb")
                        pdbStream = New FileStream(pdbFile, FileMode.Create, FileAccess.Write)
                        ' The pdb joins the temp files only when the output is itself temporary,
                        ' so the two are kept or deleted together.
                        If String.IsNullOrEmpty(options.OutputAssembly) Then options.TempFiles.AddFile(pdbFile, options.TempFiles.KeepFiles)
                    End If
                    Try
                        ' If opening either stream throws IOException, emitted stays Nothing, and
                        ' the check after the Try treats that as a failed emit.
                        emitted = compilation.Emit(peStream, pdbStream, Nothing, Nothing, arguments.ManifestResources, arguments.EmitOptions)
                    Finally
                        If pdbStream IsNot Nothing Then pdbStream.Dispose()
                    End Try
                End Using
                ' Emit diagnostics follow the parse diagnostics, so both reach the reporting loop.
                diagnostics.AddRange(emitted.Diagnostics)
            Catch ex As IOException
                results.Errors.Add(New CompilerError(outputFile, 0, 0, "BC2012", ex.Message))
            End Try
            ' A failed emit leaves no assembly behind.
            If (emitted Is Nothing OrElse Not emitted.Success) AndAlso File.Exists(outputFile) Then File.Delete(outputFile)
        End If

        For Each diagnostic As Diagnostic In diagnostics
            If diagnostic.IsSuppressed Then Continue For
            ' Info and hidden diagnostics are dropped, as are suppressed ones.
            If diagnostic.Severity <> DiagnosticSeverity.Error AndAlso diagnostic.Severity <> DiagnosticSeverity.Warning Then Continue For
            Dim fileName As String = ""
            Dim line As Integer = 0
            Dim column As Integer = 0
            ' A diagnostic with no source location is reported with an empty file name and
            ' position 0,0.
            If diagnostic.Location.IsInSource Then
                Dim span As FileLinePositionSpan = diagnostic.Location.GetLineSpan()
                fileName = span.Path
                line = span.StartLinePosition.Line + 1
                column = span.StartLinePosition.Character + 1
            End If
            Dim compilerError As New CompilerError(fileName, line, column, diagnostic.Id, diagnostic.GetMessage()) With {
                .IsWarning = diagnostic.Severity = DiagnosticSeverity.Warning}
            results.Errors.Add(compilerError)
            results.Output.Add(diagnostic.ToString())
        Next

        ' HasErrors ignores warnings. A missing output file also counts as failure, for example
        ' after a failed emit deleted it.
        If results.Errors.HasErrors OrElse Not File.Exists(outputFile) Then
            results.NativeCompilerReturnValue = 1
        Else
            results.NativeCompilerReturnValue = 0
            If options.GenerateInMemory Then
                ' Loading from the bytes leaves the file unlocked, so the temp files can later
                ' delete it.
                results.CompiledAssembly = Reflection.Assembly.Load(File.ReadAllBytes(outputFile))
            Else
                results.PathToAssembly = outputFile
            End If
        End If
        Return results
    End Function

    ''' <summary>
    ''' mscorlib (unless one is given), then every /r and /link of the command line: a rooted path as it
    ''' is, a bare name searched in the runtime directory and the /libpath directories.
    ''' </summary>
    Private Shared Function ResolveReferences(arguments As VisualBasicCommandLineArguments, sdkDirectory As String, results As CompilerResults) As List(Of MetadataReference)
        Dim commandLineReferences As New List(Of CommandLineReference)(arguments.MetadataReferences)
        ' Only the file name is compared, so any folder's mscorlib.dll counts as the core library.
        Dim hasCoreLibrary As Boolean = commandLineReferences.Any(Function(r) String.Equals(Path.GetFileName(r.Reference), "mscorlib.dll", StringComparison.OrdinalIgnoreCase))
        If Not hasCoreLibrary Then
            ' Inserted first, so mscorlib is resolved before any other reference.
            commandLineReferences.Insert(0, New CommandLineReference(Path.Combine(sdkDirectory, "mscorlib.dll"), MetadataReferenceProperties.Assembly))
        End If

        Dim searchDirectories As New List(Of String)(arguments.ReferencePaths)
        Dim facades As String = Path.Combine(sdkDirectory, "Facades")
        ' Facades is searched after the /libpath directories, only when that folder exists.
        If Directory.Exists(facades) Then searchDirectories.Add(facades)

        Dim resolved As New List(Of MetadataReference)
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each reference As CommandLineReference In commandLineReferences
            Dim fileName As String = reference.Reference
            If Not Path.IsPathRooted(fileName) Then
                ' Directories are tried in order and the first hit wins. If the bare name fails,
                ' ".dll" is appended: "/r:System.Xml" is found as "System.Xml.dll".
                Dim found As String = searchDirectories.Select(Function(folder) FindIgnoringCase(folder, fileName)).FirstOrDefault(Function(candidate) candidate IsNot Nothing)
                If found Is Nothing AndAlso Not fileName.EndsWith(".dll", StringComparison.OrdinalIgnoreCase) Then
                    found = searchDirectories.Select(Function(folder) FindIgnoringCase(folder, fileName & ".dll")).FirstOrDefault(Function(candidate) candidate IsNot Nothing)
                End If
                If found IsNot Nothing Then fileName = found
            End If
            If Not File.Exists(fileName) Then
                ' Resolution continues after a miss, so every missing library is reported in a
                ' single pass.
                results.Errors.Add(New CompilerError("", 0, 0, "BC2017", String.Format("could not find library '{0}'", reference.Reference)))
                Continue For
            End If
            fileName = Path.GetFullPath(fileName)
            ' The key is the full path plus EmbedInteropTypes. "/r:System.dll" and a rooted path
            ' to the same file yield one reference, while the same file linked and referenced
            ' yields two.
            If seen.Add(fileName & "|" & reference.Properties.EmbedInteropTypes.ToString()) Then
                resolved.Add(MetadataReference.CreateFromFile(fileName, reference.Properties))
            End If
        Next
        Return resolved
    End Function

    ''' <summary>
    ''' The file of that name in the folder, or one whose name differs only in case; Nothing when none.
    ''' </summary>
    Private Shared Function FindIgnoringCase(folder As String, fileName As String) As String
        Dim exact As String = Path.Combine(folder, fileName)
        ' The exact name is tried first; the folder listing is needed only on case-sensitive file
        ' systems.
        If File.Exists(exact) Then Return exact
        If Not Directory.Exists(folder) Then Return Nothing
        ' When several names differ only in case, the first one GetFiles lists is returned.
        Return Directory.GetFiles(folder).FirstOrDefault(Function(candidate) String.Equals(Path.GetFileName(candidate), fileName, StringComparison.OrdinalIgnoreCase))
    End Function

End Class
