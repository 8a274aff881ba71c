' Prepares a macro's embedded resource files so they can be built into a generated assembly.
' CreateForMacro copies the macro's source folder into a new temporary folder, strips file-name
' prefixes and ';' suffixes, and picks a .vbproj or, failing that, a .csproj file.
' GenerateBinaryResources renames each marked resource to a manifest resource name built from the
' project's RootNamespace and DependentUpon metadata, and converts .resx and .restext files into
' binary .resources files. It then compiles the culture-suffixed results into one satellite
' assembly per culture with VBCodeProvider. Failures are gathered in CompilerErrors instead of
' thrown, and Dispose deletes the temporary folder that every returned path points into.
Imports System.IO
Imports System.Resources
Imports System.CodeDom.Compiler
Imports Microsoft.Build.Construction
Imports Microsoft.Build.Evaluation
Imports System.Globalization

''' <summary>
''' Provides methods to prepare embedded resources of a macro so that they can be part of the generated QD macro Control library (using System.Resources.ResourceManager).
''' It needs some information that is usually not available at the runtime ie. it analyzes (on the Visual Studio project files of the macro) to prepare those embedded resources.
''' </summary>
''' <remarks>This class aims at creating "ManifestResourceName"s that are usually created at compilation time by BuildHost but that we have to generated manually. 
''' Composing the correct 'ManifestResourceName' avoids us having to deal with (in some cases) complicated C# or in general VisualBasic Build targets, task and in rare cases 
''' we would be able to call some of those targets directly. Instead of that, we achieve the generation of the correct ManifestResourceName (for each resource file) 
''' by calling a BuildHost internal class that is used following the logic done by build targets</remarks>
Friend Class EmbeddedResourcesProcessor
    Implements IDisposable

    ''' <summary>
    ''' Set only after a GenerateBinaryResources run that added no errors, so later calls return the
    ''' cached list and a failed run can be retried.
    ''' </summary>
    Private binaryResGenerated As Boolean = False

    ''' <summary>
    ''' Shared by all instances and filled on first use by GetCultureCodeFromFilename.
    ''' </summary>
    Private Shared allCultureCodes As IEnumerable(Of String) = Nothing

    ''' <summary>
    ''' Parsed from the project file on first access and reused; an empty dictionary when no project
    ''' file was found.
    ''' </summary>
    Private ReadOnly Property DependantEmbeddedResources As IDictionary(Of String, String)
        Get
            If _DependantEmbeddedResources Is Nothing Then
                _DependantEmbeddedResources = GetDependantEmbeddedResourcesFromVsProject()
            End If
            Return _DependantEmbeddedResources
        End Get
    End Property
    Private _DependantEmbeddedResources As IDictionary(Of String, String) = Nothing
    ''' <summary>
    ''' Starts as the macro id plus a dot, but InitializeTmpFolder replaces it when a top-level
    ''' *.properties.xml file exists.
    ''' </summary>
    Private ReadOnly Property FilenamesPrefix As String
        Get
            Return _FilenamesPrefix
        End Get
    End Property
    Private _FilenamesPrefix As String = ""
    ''' <summary>
    ''' Read lazily from the project file; GetRootNamespace returns "" rather than Nothing, so the
    ''' lookup runs only once even when nothing is found.
    ''' </summary>
    Public ReadOnly Property RootNamespace As String
        Get
            If _RootNamespace Is Nothing Then
                _RootNamespace = GetRootNamespace()
            End If
            Return _RootNamespace
        End Get
    End Property
    Private _RootNamespace As String = Nothing
    ''' <summary>
    ''' Collects ERP-000, ERP-001 and ERP-002 entries and any satellite-assembly compiler messages;
    ''' callers inspect it after GenerateBinaryResources returns False.
    ''' </summary>
    Public Property CompilerErrors As New CompilerErrorCollection
    Public ReadOnly Property MacroId As String
        Get
            Return _MacroId
        End Get
    End Property
    Private _MacroId As String

    Public ReadOnly Property MacroTmpFolder As String
        Get
            Return _MacroTmpFolder
        End Get
    End Property
    Private _MacroTmpFolder As String

    ''' <summary>
    ''' Paths to the marked resource files after renaming, filled by InitializeTmpFolder.
    ''' </summary>
    Public ReadOnly Property EmbeddedResourcesUncompiled As IEnumerable(Of String)
        Get
            Return _EmbeddedResourcesUncompiled
        End Get
    End Property
    Private _EmbeddedResourcesUncompiled As IList(Of String) = New List(Of String)

    ''' <summary>
    ''' Reading this property triggers GenerateBinaryResources, so the first read converts and
    ''' renames files on disk.
    ''' </summary>
    Public ReadOnly Property EmbeddedResourcesCompiled As IEnumerable(Of String)
        Get
            GenerateBinaryResources()
            Return _EmbeddedResourcesCompiled
        End Get
    End Property
    Private _EmbeddedResourcesCompiled As IList(Of String) = New List(Of String)

    ''' <summary>
    ''' First .vbproj found in the temporary folder tree, else the first .csproj, else Nothing.
    ''' </summary>
    Public ReadOnly Property VsProjectFile As String
        Get
            Return _VsProjectFile
        End Get
    End Property
    Private _VsProjectFile As String


    ''' <summary>
    ''' Instances are built only through CreateForMacro, which also prepares the temporary folder.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns Nothing when the source folder is missing; otherwise the processor owns a fresh copy
    ''' of that folder, which the caller must release with Dispose.
    ''' </summary>
    Public Shared Function CreateForMacro(ixdazaAPI As QDAPI.Common, macroID As String, srcMacroTmpFolder As String) As EmbeddedResourcesProcessor
        Dim resProcessor As New EmbeddedResourcesProcessor
        Try
            resProcessor._MacroId = macroID
            ' Default prefix, used unless a *.properties.xml file supplies another.
            resProcessor._FilenamesPrefix = macroID & "."
            ' Returning here happens before any folder is created, so nothing needs cleaning up.
            If srcMacroTmpFolder Is Nothing OrElse Not Directory.Exists(srcMacroTmpFolder) Then
                Return Nothing
            End If
            resProcessor._MacroTmpFolder = ixdazaAPI.GeneralTempDirectory
            ' A GUID in "N" form (32 hex digits, no dashes) keeps concurrent processors from
            ' sharing a folder.
            resProcessor._MacroTmpFolder = Path.Combine(resProcessor.MacroTmpFolder, "IXDAZA_macro_resources_" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(resProcessor.MacroTmpFolder)
            CopyDirectory(srcMacroTmpFolder, resProcessor._MacroTmpFolder)

            ' Must run after the copy, because it renames files inside the copied tree.
            resProcessor.InitializeTmpFolder()
        Catch ex As Exception
            ' Deletes the partly built temporary folder before the exception propagates.
            resProcessor.Dispose()
            Throw ex
        End Try
        Return resProcessor
    End Function

    ''' <summary>
    ''' Converts and renames each resource, then builds satellite assemblies; returns False when an
    ''' exception occurred or any error was added during this call.
    ''' </summary>
    Public Function GenerateBinaryResources() As Boolean
        If binaryResGenerated Then Return True
        Dim ok As Boolean = True
        ' Errors from earlier calls stay in the collection, so only entries added after this count
        ' decide the result.
        Dim errCount As Integer = CompilerErrors.Count
        Try
            ' Cleared so a retry after a failed run does not keep paths from that run.
            _EmbeddedResourcesCompiled.Clear()
            For Each res In EmbeddedResourcesUncompiled
                Dim binResFilePath As String = CompileResource(res)
                ' CompileResource returns Nothing after logging an ERP-001 error, so such files
                ' are left out.
                If binResFilePath IsNot Nothing Then
                    _EmbeddedResourcesCompiled.Add(binResFilePath)
                End If
            Next
            'Generate the satellite assemblies for all culture dependent resource files found (Suffixed with .<culture> before the extension)
            'We create a Dic having CultureCode/EmbeddedResource files correspndances, then we'll group them by culture to generate satelite assemblies for each culture code found
            Dim cultureCodeFiles As New Dictionary(Of String, IList(Of String))
            ' For example "MyApp.Strings.fr-FR.resources" yields "fr-fr" and lands in that
            ' culture's list, while "MyApp.Strings.resources" has no culture suffix and is
            ' skipped.
            For Each resfile As String In _EmbeddedResourcesCompiled
                Dim resFileCultureCode As String = GetCultureCodeFromFilename(resfile)
                If resFileCultureCode Is Nothing Then Continue For
                Dim filesForCultureCode As IList(Of String) = Nothing
                If cultureCodeFiles.TryGetValue(resFileCultureCode, filesForCultureCode) Then
                    filesForCultureCode.Add(resfile)
                Else
                    filesForCultureCode = New List(Of String)
                    filesForCultureCode.Add(resfile)
                    cultureCodeFiles.Add(resFileCultureCode, filesForCultureCode)
                End If
            Next
            'For each culture found, gererate a satellite assembly
            For Each culturesFilesKvp As KeyValuePair(Of String, IList(Of String)) In cultureCodeFiles
                Dim cultureCode As String = culturesFilesKvp.Key
                ' The culture files stay in the compiled list as well; the satellite path is
                ' appended after them.
                Dim binResFilePath As String = GenerateSatelliteAssembly(culturesFilesKvp.Value, cultureCode)
                If binResFilePath IsNot Nothing Then
                    _EmbeddedResourcesCompiled.Add(binResFilePath)
                End If
            Next
        Catch ex As Exception
            ok = False
            ' Any unexpected exception becomes one ERP-000 error whose text includes the full
            ' exception and stack trace.
            Dim err As New CompilerError
            err.Column = 0
            err.Line = 0
            err.ErrorNumber = "ERP-000"
            err.IsWarning = False
            err.FileName = ""
            err.ErrorText = String.Format("Error processing embedded resources: {0}", ex.ToString)
            CompilerErrors.Add(err)
        End Try
        If CompilerErrors.Count > errCount Then ok = False
        If ok Then binaryResGenerated = True
        Return ok
    End Function

    ''' <summary>
    ''' Strips the extension, takes the text after the last dot and returns it in lower case if it
    ''' matches a known culture name, ignoring case. "Res.fr-FR.resx" gives "fr-fr"; "Res.resx"
    ''' gives Nothing.
    ''' </summary>
    Private Function GetCultureCodeFromFilename(filename As String) As String
        If allCultureCodes Is Nothing Then
            ' Select is lazy, so each Contains call projects the cached culture array again
            ' instead of storing a list of names.
            allCultureCodes = CultureInfo.GetCultures(CultureTypes.AllCultures).Select(Function(ci) ci.Name)
        End If
        filename = IO.Path.GetFileNameWithoutExtension(filename)
        Dim lastPointPos As Integer = filename.LastIndexOf("."c)
        If lastPointPos >= 0 Then
            Dim suffix As String = filename.Substring(lastPointPos + 1)
            If allCultureCodes.Contains(suffix, StringComparer.CurrentCultureIgnoreCase) Then Return suffix.ToLower
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns "" when there is no project file or no single RootNamespace property.
    ''' </summary>
    Public Function GetRootNamespace() As String
        If VsProjectFile Is Nothing Then Return ""
        Dim projectCollection As New ProjectCollection()
        ' ProjectRootElement reads the project XML without evaluating it, so only properties
        ' written directly in this file are seen.
        Dim project As ProjectRootElement = ProjectRootElement.Open(VsProjectFile, projectCollection)

        Try
            ' Single throws when the property is absent or appears more than once; both cases fall
            ' to the catch.
            Return project.Properties.Single(Function(prop) prop.Name = "RootNamespace").Value
        Catch ex As Exception
            'The project doesn't have any root namespace defined (We've seen it in the past, ex: Microsoft.Practices.Composite)
            Return ""
        End Try


    End Function

    ''' <summary>
    ''' Renames copied files to their clean names, records the marked resources and locates the
    ''' project file.
    ''' </summary>
    Private Sub InitializeTmpFolder()

        Dim propFilesFilter As String = "*.properties.xml"
        Dim propFiles() As String = Directory.GetFiles(MacroTmpFolder, propFilesFilter, SearchOption.TopDirectoryOnly)
        If propFiles.Length > 0 Then
            ' Two extensions are stripped: "Macro1.properties.xml" becomes "Macro1.properties",
            ' then "Macro1", giving the prefix "Macro1.".
            _FilenamesPrefix = Path.GetFileNameWithoutExtension(propFiles(0))
            _FilenamesPrefix = Path.GetFileNameWithoutExtension(_FilenamesPrefix)
            _FilenamesPrefix &= "."
        End If

        'Remove prefix on emebedded resouces filenames
        Dim searchPattern As String = "*.*;er" '.Resources Files are already compiled - ';er' notes an embedded resource
        ' Lists only files whose names end in ";er"; the stored paths are the cleaned names, which
        ' exist only once the renaming loop below has run.
        Dim filelist() As String = Directory.GetFiles(MacroTmpFolder, searchPattern, SearchOption.AllDirectories)
        _EmbeddedResourcesUncompiled = filelist
        For ii As Integer = 0 To EmbeddedResourcesUncompiled.Count - 1
            _EmbeddedResourcesUncompiled(ii) = Me.GetRealFileNameWithPath(EmbeddedResourcesUncompiled(ii))
        Next

        'We remove the prefix from all files
        filelist = Directory.GetFiles(MacroTmpFolder, "*", SearchOption.AllDirectories)
        ' Every file in the tree is renamed by dropping the prefix and anything from the first
        ' ';', for example "Macro1.Form1.resx;er" becoming "Form1.resx".
        For Each srcfile In filelist
            Dim destfile As String = Me.GetRealFileNameWithPath(srcfile)
            If Not String.Equals(srcfile, destfile, StringComparison.OrdinalIgnoreCase) Then
                ' When the cleaned name already exists, the existing file is kept and the prefixed
                ' copy is deleted.
                If File.Exists(destfile) Then
                    File.Delete(srcfile)
                Else
                    File.Move(srcfile, destfile)
                End If
            End If
        Next

        'Find the vb project file
        _VsProjectFile = Nothing
        ' Searched after renaming so the path has no prefix; a .vbproj is preferred when both
        ' kinds exist.
        filelist = Directory.GetFiles(MacroTmpFolder, "*.vbproj", SearchOption.AllDirectories)
        If filelist.Length = 0 Then filelist = Directory.GetFiles(MacroTmpFolder, "*.csproj", SearchOption.AllDirectories)
        If filelist.Length > 0 Then
            _VsProjectFile = filelist(0)
        End If
    End Sub

    ''' <summary>
    ''' Subclasses MSBuild's Visual Basic manifest-name task only to reach its protected
    ''' CreateManifestName method outside a build.
    ''' </summary>
    Private Class VisualBasicManifestResourceNameResolver
        Inherits Microsoft.Build.Tasks.CreateVisualBasicManifestResourceName

        Public Function CreateManifestResourceName(fileName As String, rootNamespace As String, dependentUponFileName As String) As String
            Dim dependentUponFileStream As Stream = Nothing
            ' The dependent source file is opened for reading so the task can read the type
            ' declared there; without it the stream stays Nothing.
            If dependentUponFileName IsNot Nothing AndAlso File.Exists(dependentUponFileName) Then
                dependentUponFileStream = New FileStream(dependentUponFileName, FileMode.Open, FileAccess.Read)
            End If
            ' Using accepts a Nothing variable and then skips disposal, so a missing dependent
            ' file is fine.
            Using dependentUponFileStream
                Return CreateManifestName(fileName, Nothing, rootNamespace, dependentUponFileName, dependentUponFileStream)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' Same as the Visual Basic resolver, but applies the C# task's naming rules.
    ''' </summary>
    Private Class CSharpManifestResourceNameResolver
        Inherits Microsoft.Build.Tasks.CreateCSharpManifestResourceName

        Public Function CreateManifestResourceName(fileName As String, rootNamespace As String, dependentUponFileName As String) As String
            Dim dependentUponFileStream As Stream = Nothing
            If dependentUponFileName IsNot Nothing AndAlso File.Exists(dependentUponFileName) Then
                dependentUponFileStream = New FileStream(dependentUponFileName, FileMode.Open, FileAccess.Read)
            End If
            Using dependentUponFileStream
                Return CreateManifestName(fileName, Nothing, rootNamespace, dependentUponFileName, dependentUponFileStream)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' Maps each EmbeddedResource item that has DependentUpon metadata to the absolute path of the
    ''' file it depends on, keyed by the item's RealPath.
    ''' </summary>
    Private Function GetDependantEmbeddedResourcesFromVsProject() As IDictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        If VsProjectFile Is Nothing Then Return result
        Dim projectCollection As New ProjectCollection()
        Dim project As ProjectRootElement = ProjectRootElement.Open(VsProjectFile, projectCollection)
        ' Only items written in the project XML itself are found, since the project is not
        ' evaluated.
        Dim embeddedResources As IEnumerable(Of ProjectItemElement) = project.Items.Where(Function(item) item.ItemType = "EmbeddedResource")
        Dim vsProjectDirectory = Path.GetDirectoryName(VsProjectFile)
        Dim projItemInfoList As New List(Of ProjectItemInfo)
        For Each item As ProjectItemElement In embeddedResources
            'Each embedded item has a virtual path
            Dim virtualPath As String = item.Include()
            Dim pathOnDisk As String = virtualPath
            Try
                ' Single throws when there is no Link metadata (or several), leaving the Include
                ' value in place.
                pathOnDisk = item.Metadata.Single(Function(metadata) metadata.Name = "Link").Value
            Catch
                '[NOP]
            Finally
            End Try
            ' ProjectItemInfo resolves the item's RealPath from the project directory; that path
            ' becomes the dictionary key.
            Dim projItemInfo As New ProjectItemInfo(pathOnDisk, virtualPath, vsProjectDirectory)
            Try
                'Here we check if there is a dependency between resources (English->French 'Resources Windows') 
                Dim dependency As String = item.Metadata.Single(Function(metadata) metadata.Name = "DependentUpon").Value
                Dim absoluteDependency As String = ProjectItemInfo.GetAbsolutePath(projItemInfo.RealPath, dependency)
                ' A missing DependentUpon or a repeated RealPath throws here, and the catch leaves
                ' that item out of the map.
                result.Add(projItemInfo.RealPath, absoluteDependency)
            Catch
                '[NOP] No 'DependentUpon' for the current project item 
            Finally
            End Try
        Next
        Return result
    End Function

    ''' <summary>
    ''' Renames or converts one resource and returns its new path, or Nothing after logging ERP-001
    ''' on failure.
    ''' </summary>
    Private Function CompileResource(srcFile As String) As String
        Dim destFile As String = Nothing
        Try
            If Path.GetExtension(srcFile).ToLower = ".resources" Then
                destFile = GenerateCorrectResourceFileName(srcFile)
                ' Precompiled .resources files only need renaming to the manifest name.
                If File.Exists(srcFile) OrElse Not File.Exists(destFile) Then File.Move(srcFile, destFile)
                Return destFile
            ElseIf Path.GetExtension(srcFile).ToLower = ".resx" Then
                destFile = GenerateCorrectResourceFileName(srcFile)
                ' The extension is swapped: with root namespace "MyApp" in a VB project,
                ' "Form1.resx" becomes "MyApp.Form1.resx" and then "MyApp.Form1.resources".
                destFile = Path.Combine(Path.GetDirectoryName(destFile), Path.GetFileNameWithoutExtension(destFile) & ".resources")
                ConvertResxToBinaryResourcesFile(srcFile, destFile)
                Return destFile
            ElseIf Path.GetExtension(srcFile).ToLower = ".restext" Then
                destFile = GenerateCorrectResourceFileName(srcFile)
                destFile = Path.Combine(Path.GetDirectoryName(destFile), Path.GetFileNameWithoutExtension(destFile) & ".resources")
                ConvertRestextToBinaryResourcesFile(srcFile, destFile)
                Return destFile
            Else
                ' Other files, such as images, are only renamed; the renamed path is returned
                ' below.
                destFile = GenerateCorrectResourceFileName(srcFile)
                If File.Exists(srcFile) OrElse Not File.Exists(destFile) Then File.Move(srcFile, destFile)
            End If
        Catch ex As Exception
            ' Returning Nothing tells GenerateBinaryResources to skip this file.
            destFile = Nothing
            Dim err As New CompilerError
            err.Column = 0
            err.Line = 0
            err.ErrorNumber = "ERP-001"
            err.IsWarning = False
            err.FileName = Path.GetFileName(srcFile)
            err.ErrorText = String.Format("Couldn't compile the embedded resource to a binary '.resources' file. {0}", ex.Message)
            CompilerErrors.Add(err)
        End Try
        Return destFile
    End Function

    ''' <summary>
    ''' Copies every entry from a .resx file into a binary .resources file.
    ''' </summary>
    Private Shared Sub ConvertResxToBinaryResourcesFile(srcFile As String, destFile As String)
        Using br As ResourceWriter = New ResourceWriter(destFile)
            Using rr As ResXResourceReader = New ResXResourceReader(srcFile)
                ' Setting BasePath lets file references inside the .resx resolve relative to its
                ' own folder.
                rr.BasePath = Path.GetDirectoryName(srcFile)
                Dim d As System.Collections.IDictionaryEnumerator = rr.GetEnumerator
                While d.MoveNext
                    br.AddResource(CStr(d.Key), d.Value)
                End While
            End Using
            ' Generate writes the collected entries to destFile; the reader is already closed by
            ' then.
            br.Generate()
        End Using
    End Sub

    ''' <summary>
    ''' Builds one satellite assembly holding the given culture's .resources files; returns its
    ''' path, or Nothing after logging errors.
    ''' </summary>
    Private Function GenerateSatelliteAssembly(srcResourceFiles As IEnumerable(Of String), cultureCode As String) As String
        Dim destFile As String = ""
        Try
            'Generate a Satellite Assembly file containing only culture dependant resources - for culture 'cultureCode'
            destFile = String.Format("EMBEDDED_SATELLITE_ASSEMBLY.{0}.resources.dll", cultureCode)
            destFile = Path.Combine(MacroTmpFolder, destFile)
            ' A library is produced and each file is embedded as a resource; the source below only
            ' adds the AssemblyCulture attribute.
            Dim cc As New CompilerParameters()
            cc.GenerateExecutable = False
            cc.OutputAssembly = destFile
            For Each culturedep As String In srcResourceFiles
                cc.EmbeddedResources.Add(culturedep)
            Next
            'Create the satellite assembly's code - tagged with the AssemblyCulture for the current culture code
            Dim csCode As String = String.Format("Imports System.Reflection " & vbCrLf &
                                                   "                                                       <Assembly: AssemblyCulture(""{0}"")>", cultureCode)
            'Performs an in-memory compilation of the source to create the satellite assembly
            Dim results As CompilerResults = New VBCodeProvider().CompileAssemblyFromSource(cc, csCode)

            ' The Errors collection also holds warnings, so any entry, warnings included, discards
            ' the assembly path.
            If results.Errors.Count > 0 Then
                For Each err As CompilerError In results.Errors
                    CompilerErrors.Add(err)
                Next
                destFile = Nothing
            End If
        Catch ex As Exception
            ' Here destFile still holds the path built above unless the failure came first, so the
            ' error names the intended assembly.
            Dim err As New CompilerError
            err.Column = 0
            err.Line = 0
            err.ErrorNumber = "ERP-002"
            err.IsWarning = False
            err.FileName = Path.GetFileName(destFile)
            err.ErrorText = String.Format("Couldn't generate a satellite assembly with resources. {0}", ex.Message)
            CompilerErrors.Add(err)
            destFile = Nothing
        End Try
        Return destFile
    End Function

    ''' <summary>
    ''' Same conversion as for .resx, but reads the text .restext format.
    ''' </summary>
    Private Shared Sub ConvertRestextToBinaryResourcesFile(srcFile As String, destFile As String)
        Using br As ResourceWriter = New ResourceWriter(destFile)
            Using rr As RestextResourceReader = New RestextResourceReader(srcFile)
                Dim d As System.Collections.IDictionaryEnumerator = rr.GetEnumerator
                While d.MoveNext
                    br.AddResource(CStr(d.Key), d.Value)
                End While
            End Using
            br.Generate()
        End Using
    End Sub

    ''' <summary>
    ''' Builds the manifest resource name for a file and returns it as a path in the same folder, so
    ''' the caller renames the file in place.
    ''' </summary>
    Private Function GenerateCorrectResourceFileName(resourceFile As String) As String
        Dim filename As String
        Dim dependentFileName As String = Nothing
        ' Files with DependentUpon metadata use MSBuild's naming rules, which can take the type
        ' name from the dependent source file.
        If DependantEmbeddedResources.TryGetValue(resourceFile, dependentFileName) Then
            If VsProjectFile IsNot Nothing AndAlso Path.GetExtension(VsProjectFile).ToLower = ".csproj" Then
                Dim cSharpRNR As New CSharpManifestResourceNameResolver
                filename = cSharpRNR.CreateManifestResourceName(resourceFile, Me.RootNamespace, dependentFileName)
                ' The source extension is appended so that CompileResource's later extension swap
                ' replaces only that part.
                filename &= Path.GetExtension(resourceFile)
            Else
                Dim vbRNR As New VisualBasicManifestResourceNameResolver
                filename = vbRNR.CreateManifestResourceName(resourceFile, Me.RootNamespace, dependentFileName)
                filename &= Path.GetExtension(resourceFile)
            End If
        Else
            'Get the virtual path in the vb/cs project
            'Application xaml dependant files (RichTextBox.xaml has a dependant file ie. RichTextBox.xaml.vb)
            If VsProjectFile IsNot Nothing AndAlso Path.GetExtension(VsProjectFile).ToLower = ".csproj" Then
                ' C# names include the folder path: "C:\tmp\x\Images\Logo.png" with base
                ' "C:\tmp\x" becomes "Images.Logo.png".
                filename = GetRelativePath(resourceFile, MacroTmpFolder).Replace("\"c, "."c)
            Else
                filename = Path.GetFileName(resourceFile)
            End If
            ' With root namespace "MyApp", "Logo.png" becomes "MyApp.Logo.png"; an empty root
            ' namespace leaves the name bare.
            If RootNamespace.Length > 0 Then filename = RootNamespace & "." & filename
        End If
        Return Path.Combine(Path.GetDirectoryName(resourceFile), filename)
    End Function

    ''' <summary>
    ''' Computes a path relative to basePath with Uri.MakeRelativeUri and returns Nothing if any
    ''' step throws.
    ''' </summary>
    Private Shared Function GetRelativePath(ByVal absoluteFilePath As String, ByVal basePath As String) As String
        Dim relativePath As String = Nothing
        Try
            'Specifie le chemin d'accès absolu du fichier
            Dim uriPath As New Uri(absoluteFilePath)
            'Spécifie le répertoire qui sera le répertoire racine de la variable relativePath
            If Not basePath.EndsWith("\") Then
                basePath = basePath & "\"
            End If
            ' The trailing backslash makes the Uri treat basePath as a folder; otherwise its last
            ' segment would be dropped from the base.
            Dim uriRacine As New Uri(basePath)
            'Obtient la variable relativePath
            Dim uriRelativePath As Uri = uriRacine.MakeRelativeUri(uriPath)
            relativePath = uriRelativePath.ToString
            If basePath.Contains("\") Then
                ' MakeRelativeUri yields forward slashes and percent-escapes, such as %20 for a
                ' space, so both are turned back into Windows path form.
                relativePath = relativePath.Replace("/", "\")
                relativePath = Uri.UnescapeDataString(relativePath)
            End If
        Catch ex As Exception
        End Try
        Return relativePath
    End Function

    Private Shared Function GetAbsolutePath(basePath As String, relativePath As String) As String
        Try
            Return New Uri(New Uri(basePath), relativePath).LocalPath
        Catch
            Return basePath
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Removes the prefix, then cuts at the first ';': with prefix "Macro1.", "Macro1.Logo.png;er"
    ''' gives "Logo.png".
    ''' </summary>
    Private Function GetRealFileName(filepath As String) As String
        Dim filename As String = RemoveFilePrefix(Path.GetFileName(filepath))
        Dim nonCleanedPartPos As Integer = filename.IndexOf(";"c)
        ' A position of 0 is not cut, so a name starting with ';' is kept whole.
        If nonCleanedPartPos > 0 Then filename = filename.Substring(0, nonCleanedPartPos)
        Return filename
    End Function

    Private Function GetRealFileNameWithPath(filepath As String) As String
        Return Path.Combine(Path.GetDirectoryName(filepath), GetRealFileName(filepath))
    End Function

    ''' <summary>
    ''' Callers pass only a file name, so the directory part here is empty and the result is just
    ''' the name.
    ''' </summary>
    Private Function RemoveFilePrefix(filepath As String) As String
        Dim directoryPath As String = Path.GetDirectoryName(filepath)
        Dim filename As String = Path.GetFileName(filepath)
        'A prefix is removed if found
        If filename.StartsWith(FilenamesPrefix) Then
            filename = filename.Substring(FilenamesPrefix.Length)
        End If
        Return Path.Combine(directoryPath, filename)
    End Function

    ''' <summary>
    ''' Recursive copy; File.Copy does not overwrite, which works here because the destination
    ''' folder is newly created.
    ''' </summary>
    Private Shared Sub CopyDirectory(sourcePath As String, destPath As String)
        If Not Directory.Exists(destPath) Then
            Directory.CreateDirectory(destPath)
        End If
        For Each sourceFile As String In Directory.GetFiles(sourcePath)
            Dim destFile As String = Path.Combine(destPath, Path.GetFileName(sourceFile))
            File.Copy(sourceFile, destFile)
        Next
        For Each folder As String In Directory.GetDirectories(sourcePath)
            Dim dest As String = Path.Combine(destPath, Path.GetFileName(folder))
            CopyDirectory(folder, dest)
        Next
    End Sub

    ''' <summary>
    ''' Makes a second Dispose call harmless.
    ''' </summary>
    Private disposedValue As Boolean ' Pour détecter les appels redondants

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Deletes the whole temporary folder, so every path handed out by this instance stops
        ' existing after disposal.
        If Not Me.disposedValue Then
            If _MacroTmpFolder IsNot Nothing AndAlso Directory.Exists(_MacroTmpFolder) Then
                Directory.Delete(MacroTmpFolder, True)
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region "IDisposable Support"
    ' Ce code a été ajouté par Visual Basic pour bien implémenter le modèle Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ne modifiez pas ce code. Mettez le code de nettoyage dans Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
