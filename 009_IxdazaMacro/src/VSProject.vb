' Turns a macro into a Visual Studio solution on disk and reads such project files back into lists
' of files, references, COM references and imports. CreateSolutionFromMacro asks the user whether
' to reuse or clear a non-empty folder. It then takes the VB or C# path, which extracts solution,
' project and AssemblyInfo files from embedded resources, renames and re-identifies them, and
' injects the macro's items with InsertCommonItemsInVsProjectFile before
' CopyIncludedFilesToVsProject copies the real files. The reading and normalizing methods each
' open the project with their own ProjectCollection and hold no shared state between calls.
Imports System.IO
Imports System.Reflection
Imports Microsoft.Build.Evaluation
Imports Microsoft.Build.Construction
Imports Qdv.QDAPI
Imports Ixdaza.DynamicCompilation
Imports Ixdaza.UserApi
Imports LorsaTro.Common

''' <summary>
''' Holds only shared methods and no fields, so callers may use any method alone and in any order.
''' </summary>
Public Class VsProject

#Region "Create VisualStudio solution"

    ''' <summary>
    ''' Returns the .sln path to open, or Nothing when the user cancels or when a kept folder has no
    ''' .sln at its top level. A missing or empty folder goes straight to generation. On No, the
    ''' existing solution is reused without regenerating anything. On Yes, the whole folder tree is
    ''' deleted before generation starts.
    ''' </summary>
    Public Shared Function CreateSolutionFromMacro(macroName As String, macroID As String, macroContainer As IMacroContainer, solutionFolder As String, currentUserApiProxyVersion As Integer) As String
        Dim solutionFile As String = Nothing
        If Directory.Exists(solutionFolder) AndAlso Directory.GetFileSystemEntries(solutionFolder).Length > 0 Then
            ' Only Cancel, No and Yes are handled; any other dialog result falls through to
            ' generation into the existing folder without deleting it.
            Select Case New OverwriteTmpFolderDlg() With {.SolutionFolder = solutionFolder}.ShowDialog()
                Case DialogResult.Cancel
                    Return Nothing
                Case DialogResult.No
                    ' Only the top folder is searched, and the first match in the order GetFiles
                    ' returns is used.
                    With Directory.GetFiles(solutionFolder, "*.sln", SearchOption.TopDirectoryOnly)
                        Return If(.Length > 0, .First(), Nothing)
                    End With
                Case DialogResult.Yes
                    ' Overwrite folder by delete it before re-create
                    Directory.Delete(solutionFolder, True)
            End Select
        End If

        ' Using disposes the macro even when generation throws.
        Using macro = QdvMacro.CreateFromMacroContainer(macroName, macroID, macroContainer, currentUserApiProxyVersion)
            ' Needed after the Yes branch deleted the folder as well as for a folder that never
            ' existed; nested folders such as My Project are created later by
            ' ExtractFileFromResource.
            If Not Directory.Exists(solutionFolder) Then
                Directory.CreateDirectory(solutionFolder)
            End If
            ' Every language other than VbNet is generated as a C# project.
            If macro.Language = MacroLanguage.VbNet Then
                solutionFile = CreateVbSolutionFromMacro(macro, solutionFolder)
            Else
                solutionFile = CreateCsharpSolutionFromMacro(macro, solutionFolder)
            End If

        End Using
        Return solutionFile
    End Function

#End Region

#Region "Get project properties"
    ''' <summary>
    ''' Reads the QdvMacroId property as written in the XML, without evaluation. Single throws when
    ''' the property is absent or appears more than once, and the catch turns both cases into
    ''' Nothing. Open sits outside the Try, so a missing or malformed project file still throws to
    ''' the caller.
    ''' </summary>
    Public Shared Function GetQdvMacroIdFromVsProject(projectFile As String) As String
        Dim projectCol = New ProjectCollection()
        Dim vsProj As ProjectRootElement = ProjectRootElement.Open(projectFile, projectCol)
        Try
            Return vsProj.Properties.Single(Function(prop) prop.Name = "QdvMacroId").Value
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary> Retrieve all code files (*.vb, *.cs) from a VS project </summary>
    ''' <param name="projectFile"></param>
    ''' <returns>List of ProjectItemInfo with relative paths</returns>
    Public Shared Function GetCodeFilesFromVsProject(projectFile As String) As IEnumerable(Of ProjectItemInfo)
        Dim projectCol = New ProjectCollection()
        Dim vsProj As ProjectRootElement = ProjectRootElement.Open(projectFile, projectCol)
        Dim assemblyInfoFilePath As String = ""
        ' The extension is compared lower-cased, so ".VBPROJ" also counts as VB; every other
        ' extension, .csproj included, uses the C# AssemblyInfo path.
        If Path.GetExtension(projectFile).ToLower = ".vbproj" Then
            assemblyInfoFilePath = "My Project\AssemblyInfo.vb"
        Else
            assemblyInfoFilePath = "Properties\AssemblyInfo.cs"
        End If
        Dim compileItems = vsProj.Items.Where(Function(item) item.ItemType = "Compile")
        Dim projectPath = Path.GetDirectoryName(projectFile)
        Dim codeFiles = New List(Of ProjectItemInfo)()
        For Each item In compileItems
            Dim include As String = item.Include
            ' Equals is ordinal and case-sensitive, so the AssemblyInfo item is skipped only when
            ' Include matches exactly; "my project\assemblyinfo.vb" would be kept as a code file.
            If Not include.Equals(assemblyInfoFilePath) Then
                ' We store path in project A/B/C when file is stored in A/B/C folder, no matter if file is present in real directory
                Dim relativePath As String = include
                ' Single throws when there is no Link metadata, leaving the hierarchy path equal
                ' to Include. Example: Include "..\Shared\A.vb" with Link "Tools\A.vb" gives
                ' hierarchy path "Tools\A.vb" and real include "..\Shared\A.vb".
                Try
                    relativePath = item.Metadata.Single(Function(metadata) metadata.Name = "Link").Value
                Catch ex As Exception
                End Try


                ' Receives the hierarchy path, the on-disk include and the project folder, which
                ' the form detection below reads back through RealPath.
                Dim projectItem = New ProjectItemInfo(relativePath,
                                                      include,
                                                      projectPath)
                ' Retrieve custom metadata from projectfile
                RetrieveProjectItemMetadata(item, projectItem)
                ' Metadata is copied before adding so that ComputeIsQdvFormMetadata can read
                ' SubType and DependentUpon from every item.
                codeFiles.Add(projectItem)
            End If
        Next
        ' Compute IsQdvForm metadata
        ComputeIsQdvFormMetadata(codeFiles)
        Return codeFiles
    End Function

    ''' <summary>
    ''' Add metadata from a ProjectFileElement to a ProjectItemInfo
    ''' </summary>
    ''' <param name="srcItem">The src ProjectFileElement</param>
    ''' <param name="dstItem">The dst ProjectItemInfo</param>
    Private Shared Sub RetrieveProjectItemMetadata(srcItem As ProjectItemElement, dstItem As ProjectItemInfo)
        ' Each metadata name is written by name into the item, so SubType, DependentUpon and any
        ' custom metadata travel with the file.
        For Each metadata As ProjectMetadataElement In srcItem.Metadata
            dstItem.Metadata(metadata.Name) = metadata.Value
        Next
    End Sub

    ''' <summary>
    ''' Compute metadata IsQdvForm for all project items in files list which represent a Form
    ''' </summary>
    ''' <param name="files">List of ProjectItemInfo representing code files (.vb, .cs)</param>
    Private Shared Sub ComputeIsQdvFormMetadata(files As List(Of ProjectItemInfo))
        ' Stores lower-cased real paths so that the second pass matches designer parents
        ' regardless of letter case.
        Dim formsPath = New List(Of String)()
        ' First compute primary form file (*.Form.vb ...)
        For Each fileItem In files
            ' SubType is compared lower-cased, so "Form" and "form" both match; other values such
            ' as "UserControl" are not marked.
            If fileItem.Metadata.ContainsKey("SubType") AndAlso fileItem.Metadata("SubType").ToLower = "form" Then
                fileItem.Metadata("IsQdvForm") = ".FORM"
                formsPath.Add(fileItem.RealPath.ToLower)
            End If
        Next

        ' Compute designer files (*.Form.Designer.vb ...). Json file doesn't need to be computed.
        For Each fileItem In files
            ' The name is tested without its extension, so "Main.Designer.vb" gives
            ' "Main.Designer", which ends with "Designer". A designer file with no DependentUpon
            ' is never marked.
            If Path.GetFileNameWithoutExtension(fileItem.RealPath).EndsWith("Designer", StringComparison.InvariantCultureIgnoreCase) AndAlso fileItem.Metadata.ContainsKey("DependentUpon") Then    ' ...Designer.vb ...
                Dim dependCodeFileName As String = fileItem.Metadata("DependentUpon")   ' ... .Form.vb
                ' DependentUpon is relative to the designer's own folder, so it is resolved
                ' against that folder, with a trailing backslash, before the comparison with the
                ' stored form paths.
                dependCodeFileName = ProjectItemInfo.GetAbsolutePath(Path.GetDirectoryName(fileItem.RealPath) + "\", dependCodeFileName)
                ' Only designers whose parent was marked as a form in the first pass get
                ' ".FORM.Designer"; a designer of any other file keeps no IsQdvForm entry.
                If formsPath.Contains(dependCodeFileName.ToLower) Then
                    fileItem.Metadata("IsQdvForm") = ".FORM.Designer"
                End If
            End If
        Next
    End Sub

    ''' <summary> Retrieve all EmbeddedResources files from a VS project </summary>
    ''' <param name="projectFile"></param>
    ''' <returns>List of ProjectItemInfo with relative paths</returns>
    Public Shared Function GetEmbeddedResourcesFromVsProject(projectFile As String) As IEnumerable(Of ProjectItemInfo)
        ' Uses the same Link handling as code files, but nothing is excluded and no metadata is
        ' copied, so each resource carries only its paths.
        Dim projectCol = New ProjectCollection()
        Dim vsProj As ProjectRootElement = ProjectRootElement.Open(projectFile, projectCol)
        Dim resourceItems = vsProj.Items.Where(Function(item) item.ItemType = "EmbeddedResource")
        Dim projectPath = Path.GetDirectoryName(projectFile)
        Dim resources = New List(Of ProjectItemInfo)()
        For Each item In resourceItems
            ' We store path in project A/B/C when file is stored in A/B/C folder, no matter if file is present in real directory
            Dim include As String = item.Include
            Dim relativePath As String = include
            Try
                relativePath = item.Metadata.Single(Function(metadata) metadata.Name = "Link").Value
            Catch ex As Exception
            End Try

            Dim projectItem = New ProjectItemInfo(relativePath,
                                                  include,
                                                  projectPath)
            resources.Add(projectItem)
        Next
        Return resources
    End Function

    ''' <summary> Retrieve all Content files from a VS project </summary>
    ''' <param name="projectFile"></param>
    ''' <returns>List of ProjectItemInfo with relative paths</returns>
    Public Shared Function GetContentFilesFromVsProject(projectFile As String) As IEnumerable(Of ProjectItemInfo)
        ' Same path logic as embedded resources, applied to Content items.
        Dim projectCol = New ProjectCollection()
        Dim vsProj As ProjectRootElement = ProjectRootElement.Open(projectFile, projectCol)
        Dim contentItems = vsProj.Items.Where(Function(item) item.ItemType = "Content")
        Dim projectPath = Path.GetDirectoryName(projectFile)
        Dim contentFiles = New List(Of ProjectItemInfo)()
        For Each item In contentItems
            ' We store path in project A/B/C when file is stored in A/B/C folder, no matter if file is present in real directory
            Dim include As String = item.Include
            Dim relativePath As String = include
            Try
                relativePath = item.Metadata.Single(Function(metadata) metadata.Name = "Link").Value
            Catch ex As Exception
            End Try

            Dim projectItem = New ProjectItemInfo(relativePath,
                                                  include,
                                                  projectPath)
            contentFiles.Add(projectItem)
        Next
        Return contentFiles
    End Function

    ''' <summary> Retrieve all None files from a VS project </summary>
    ''' <param name="projectFile"></param>
    ''' <returns>List of ProjectItemInfo with relative paths</returns>
    Public Shared Function GetNoneBuildFilesFromVsProject(projectFile As String) As IEnumerable(Of ProjectItemInfo)
        ' Same path logic again, for None items, which are part of the project but not compiled.
        Dim projectCol = New ProjectCollection()
        Dim vsProj As ProjectRootElement = ProjectRootElement.Open(projectFile, projectCol)
        Dim noneItems = vsProj.Items.Where(Function(item) item.ItemType = "None")
        Dim projectPath = Path.GetDirectoryName(projectFile)
        Dim noneFiles = New List(Of ProjectItemInfo)()
        For Each item In noneItems
            ' We store path in project A/B/C when file is stored in A/B/C folder, no matter if file is present in real directory
            Dim include As String = item.Include
            Dim relativePath As String = include
            Try
                relativePath = item.Metadata.Single(Function(metadata) metadata.Name = "Link").Value
            Catch ex As Exception
            End Try

            Dim projectItem = New ProjectItemInfo(relativePath,
                                                  include,
                                                  projectPath)
            noneFiles.Add(projectItem)
        Next
        Return noneFiles
    End Function

    ''' <summary> Retrieve all References from a VS project </summary>
    ''' <param name="projectFile"></param>
    ''' <returns>List of Reference path</returns>
    Public Shared Function GetReferencesFromVsProject(projectFile As String) As IEnumerable(Of String)
        ' Each Include is reduced to its simple assembly name. A HintPath folder is prepended only
        ' when that folder differs from the application startup folder and no same-named DLL
        ' exists in the startup folder. Items without a HintPath stay as bare names.
        Dim projectCol = New ProjectCollection()
        Dim vsProj As ProjectRootElement = ProjectRootElement.Open(projectFile, projectCol)
        Dim referenceItems = vsProj.Items.Where(Function(item) item.ItemType = "Reference")
        Dim appliStartupPath = CommonUtility.ApplicationStartupPath()
        ' Normalized once so that every HintPath folder is compared upper-cased and without
        ' trailing separators.
        appliStartupPath = NormalizePath(appliStartupPath)
        Dim references = New List(Of String)()
        For Each item In referenceItems
            Dim referencePath As String = item.Include
            referencePath = GetAssemblySimpleName(referencePath)
            Try
                Dim hintPath = item.Metadata.Single(Function(metadata) metadata.Name = "HintPath").Value
                ' Make it absolute
                hintPath = ProjectItemInfo.GetAbsolutePath(Path.GetDirectoryName(projectFile), hintPath)
                ' Example: the startup folder is C:\App and the HintPath resolves to
                ' C:\lib\Foo.dll. If C:\App\Foo.dll is absent, the entry becomes "C:\lib\Foo",
                ' with no extension. If that file exists, the bare "Foo" is kept. Any exception,
                ' including the one Single throws for a missing HintPath, also keeps the bare
                ' name.
                If NormalizePath(Path.GetDirectoryName(hintPath)) <> appliStartupPath AndAlso Not File.Exists(Path.Combine(appliStartupPath, referencePath + ".dll")) Then
                    referencePath = Path.Combine(Path.GetDirectoryName(hintPath), referencePath)
                End If
            Catch ex As Exception
            End Try
            references.Add(referencePath)
        Next
        Return references
    End Function

    ''' <summary>
    ''' A Nothing path yields an empty list instead of an error. Import items are returned exactly
    ''' as written, duplicates included.
    ''' </summary>
    Public Shared Function GetImportedNamespaces(projectFile As String) As IEnumerable(Of String)
        Dim importedNamespaces = New List(Of String)()
        If projectFile Is Nothing Then
            Return importedNamespaces
        End If
        Dim projectCol = New ProjectCollection()
        Dim vsProj As ProjectRootElement = ProjectRootElement.Open(projectFile, projectCol)
        Dim importItems = vsProj.Items.Where(Function(item) item.ItemType = "Import")
        For Each item In importItems
            importedNamespaces.Add(item.Include)
        Next
        Return importedNamespaces
    End Function

    ''' <summary>
    ''' Keeps the text before the first comma, trimmed; input without a comma comes back unchanged
    ''' and untrimmed.
    ''' </summary>
    Private Shared Function GetAssemblySimpleName(fullName As String) As String
        Dim idx As Integer = fullName.IndexOf(","c)
        If idx >= 0 Then
            Return fullName.Substring(0, idx).Trim()
        Else
            Return fullName
        End If
    End Function

    ''' <summary> Retrieve all COM References from a VS project </summary>
    ''' <param name="projectFile"></param>
    ''' <returns>List of TypeLibInfo for all COM References from project</returns>
    Public Shared Function GetComReferencesFromVsProject(projectFile As String) As IEnumerable(Of TypeLibInfo)
        ' A COM reference is listed only if its Guid parses and Guid, VersionMajor, VersionMinor
        ' and Lcid each occur exactly once. Otherwise Single or the Guid constructor throws and
        ' the item is skipped. If CreateInfo returns Nothing, the item is also dropped.
        Dim projectCol = New ProjectCollection()
        Dim vsProj As ProjectRootElement = ProjectRootElement.Open(projectFile, projectCol)
        Dim comReferenceItems = vsProj.Items.Where(Function(item) item.ItemType = "COMReference")
        Dim comReferences = New List(Of TypeLibInfo)()
        For Each item In comReferenceItems
            Dim tlb As String = item.Include
            Dim tlbInfo As TypeLibInfo = Nothing
            Try
                Dim guidMetadata = item.Metadata.Single(Function(metadata) metadata.Name = "Guid")
                Dim tlbGuid = New Guid(guidMetadata.Value)
                Dim majorVer As Integer = 0
                Dim minorVer As Integer = 0
                Dim lcid As Integer = 0
                ' TryParse leaves 0 for text that is not a number, but metadata that is missing
                ' altogether still throws from Single and skips the whole item.
                Int32.TryParse(item.Metadata.Single(Function(metadata) metadata.Name = "VersionMajor").Value, majorVer)
                Int32.TryParse(item.Metadata.Single(Function(metadata) metadata.Name = "VersionMinor").Value, minorVer)
                Int32.TryParse(item.Metadata.Single(Function(metadata) metadata.Name = "Lcid").Value, lcid)
                tlbInfo = TypeLibInfo.CreateInfo(tlbGuid, majorVer, minorVer, lcid)
            Catch ex As Exception
            End Try
            If tlbInfo IsNot Nothing Then
                comReferences.Add(tlbInfo)
            End If
        Next
        Return comReferences
    End Function

#End Region

#Region "Normalize files from associated VS project"

    ''' <summary> Normalize all project items by :
    ''' - Modifying Include by using the Link metadata
    ''' - Removing Link metadata
    ''' - Removing hierarchy name if the project is editable in Qdv.Must be specified which type of files must not be modified </summary>
    ''' <param name="projectFile"></param>
    Public Shared Sub NormalizeAllFilesInVsProject(projectFile As String)
        ' Decided before any item changes, by a separate open of the same file; it controls
        ' whether paths are also flattened.
        Dim isEditable = IsProjectEditableInQdv(projectFile)
        Dim projectCol = New ProjectCollection()
        Dim projRoot = ProjectRootElement.Open(projectFile, projectCol)
        Dim items = projRoot.Items
        ' A Static local in a Shared method is initialized once and shared by all calls. It names
        ' the metadata whose values are paths, which must be flattened together with Include so
        ' that links between items still match.
        Static projMetadataContainingPath As String() = {"DependentUpon", "LastGenOutput", "Link"}
        ' Remove Link items because they are not hierarchy file names used by Qdv
        For Each item In items
            If CanNormalizeProjectItem(item) Then
                Dim realFilePath = item.Include

                Try
                    ' When Link exists, Include takes the hierarchy path and the Link element is
                    ' removed. Example: Include "..\Shared\A.vb" with Link "Tools\A.vb" becomes
                    ' Include "Tools\A.vb" with no Link.
                    Dim linkMetadata = item.Metadata.Single(Function(metadata) metadata.Name = "Link")
                    realFilePath = linkMetadata.Value
                    item.Include = realFilePath
                    item.RemoveChild(linkMetadata)
                Catch ex As Exception
                End Try
                If isEditable Then
                    ' Example: "Forms\Sub\Main.vb" becomes "Forms_Sub_Main.vb", and a
                    ' DependentUpon of "Forms\Sub\Main.vb" on its designer becomes the same
                    ' flattened name, so the pair still matches.
                    item.Include = FlattenProjectHierarchyPath(item.Include)
                    For Each metadata As ProjectMetadataElement In item.Metadata
                        If projMetadataContainingPath.Contains(metadata.Name) Then
                            metadata.Value = FlattenProjectHierarchyPath(metadata.Value)
                        End If
                    Next
                End If
            End If
        Next

        ' Save normalized project file
        projRoot.Save()
    End Sub

    ''' <summary>
    ''' True when the project has no EmbeddedResource, Content or None items; Compile, Reference,
    ''' COMReference and Import items do not matter. A project with no items at all counts as
    ''' editable.
    ''' </summary>
    Public Shared Function IsProjectEditableInQdv(projectFile As String) As Boolean
        Dim projectCol = New ProjectCollection()
        Dim projRoot = ProjectRootElement.Open(projectFile, projectCol)
        Dim items = projRoot.Items
        ' Editable projects must not have other types of file like embedded resources, content files or none files
        Return items.Any(Function(item) item.ItemType = "EmbeddedResource" OrElse item.ItemType = "Content" OrElse item.ItemType = "None") = False
    End Function

    ''' <summary>
    ''' References are left untouched, so their assembly names and HintPath values are never
    ''' rewritten by Link handling or flattening.
    ''' </summary>
    Private Shared Function CanNormalizeProjectItem(item As ProjectItemElement) As Boolean
        If item.ItemType = "Reference" Then Return False
        Return True
    End Function


    ''' <summary>
    ''' Both separator kinds become underscores, while case and every other character are kept:
    ''' "a/b\c.vb" gives "a_b_c.vb".
    ''' </summary>
    Public Shared Function FlattenProjectHierarchyPath(projHierarchyPath As String) As String
        projHierarchyPath = projHierarchyPath.Replace("\"c, "_"c)
        projHierarchyPath = projHierarchyPath.Replace("/"c, "_"c)
        Return projHierarchyPath
    End Function

#End Region

#Region "Create new VS project"

    ''' <summary>
    ''' The order matters. The project is renamed and patched first because
    ''' InsertCommonItemsInVsProjectFile opens it under its final name. The .sln is patched
    ''' afterwards to point at the renamed project with the same GUID, and the files are copied
    ''' last. Resource names join this class's namespace with dotted folder segments, so "My
    ''' Project.AssemblyInfo.vb" is written to "My Project\AssemblyInfo.vb".
    ''' </summary>
    Private Shared Function CreateVbSolutionFromMacro(macro As QdvMacro, solutionFolder As String) As String
        Dim tmpVsProjDesFolder = MethodBase.GetCurrentMethod().DeclaringType.Namespace + ".Resources.ProjectVB."
        Dim solutionFile = ExtractFileFromResource(tmpVsProjDesFolder + "MacroProjectVB.sln", Path.Combine(solutionFolder, "MacroProjectVB.sln"))
        Dim vsProjectFile = ExtractFileFromResource(tmpVsProjDesFolder + "MacroProjectVB.vbproj", Path.Combine(solutionFolder, "MacroProjectVB.vbproj"))
        Dim projectAssemblyFile = ExtractFileFromResource(tmpVsProjDesFolder + "My Project.AssemblyInfo.vb", Path.Combine(solutionFolder, "My Project\AssemblyInfo.vb"))

        ' The macro name is made file-safe once and then used for the project file, the solution
        ' file and the text inside all three files.
        Dim projectName = NormalizeSolutionProjectNameOrPath(macro.MacroName)
        ' Rename vbproj file
        Dim extractedFile = vsProjectFile
        ' The extension of the extracted file is kept, so the project becomes
        ' "<projectName>.vbproj" in the same folder.
        vsProjectFile = Path.Combine(solutionFolder, projectName + Path.GetExtension(extractedFile))
        File.Move(extractedFile, vsProjectFile)
        ' replace project name GUID by a new one
        Dim newVbProjGuid As String = Guid.NewGuid().ToString("B").ToUpper()
        Dim s = File.ReadAllText(vsProjectFile)
        ' The fixed GUID text of the extracted file is replaced first. Then every occurrence of
        ' the template name, not only quoted ones, takes the project name.
        s = s.Replace("{00841198-8698-44EA-A59C-6D10EBC42723}", newVbProjGuid)
        s = s.Replace("MacroProjectVB", projectName)
        ' Encoding.UTF8 makes File.WriteAllText write a byte order mark; the C# path writes
        ' without one.
        File.WriteAllText(vsProjectFile, s, Text.Encoding.UTF8)
        ' Inject all files and references inside the vbProj
        InsertCommonItemsInVsProjectFile(macro, vsProjectFile)

        ' Rename sln file
        extractedFile = solutionFile
        solutionFile = Path.Combine(solutionFolder, projectName + Path.GetExtension(extractedFile))
        File.Move(extractedFile, solutionFile)
        s = File.ReadAllText(solutionFile)
        s = s.Replace("{00841198-8698-44EA-A59C-6D10EBC42723}", newVbProjGuid)
        ' In the solution only quoted occurrences are replaced: the project's display name and its
        ' relative project path.
        s = s.Replace("""MacroProjectVB""", String.Format("""{0}""", projectName))
        s = s.Replace("""MacroProjectVB.vbproj""", String.Format("""{0}.vbproj""", projectName))
        File.WriteAllText(solutionFile, s, Text.Encoding.UTF8)

        ' Rename GUID inside AssemblyInfo.vb file
        Dim newProjGuid As String = Guid.NewGuid().ToString("D")
        s = File.ReadAllText(projectAssemblyFile)
        s = s.Replace("ada69b42-c3ec-467c-8e6f-01f935e70975", newProjGuid)
        s = s.Replace("""MacroProjectVB""", String.Format("""{0}""", projectName))
        File.WriteAllText(projectAssemblyFile, s, Text.Encoding.UTF8)

        ' Copy included files to the VS project folder
        CopyIncludedFilesToVsProject(macro, solutionFolder)

        Return solutionFile
    End Function

    ''' <summary>
    ''' Inject References and CodeFiles items to a VS project file
    ''' </summary>
    ''' <param name="projectFile">The VS project file</param>
    ''' <remarks>This method use VS project file pattern used by MacroProject samples: 
    '''  <Compile Include = "Form1.vb" >
    '''   <SubType>Form</SubType>
    '''</Compile>
    '''<Compile Include = "Form1.Designer.vb" >
    '''   <DependentUpon>Form1.vb</DependentUpon>
    '''</Compile>
    ''' </remarks>
    Private Shared Sub InsertCommonItemsInVsProjectFile(macro As QdvMacro, projectFile As String)
        ' When the macro has its own project file, it is opened in the same collection so that
        ' AddProjectItem can copy each matching item's metadata from it.
        Dim projectCol = New ProjectCollection()
        Dim vsProj As ProjectRootElement = ProjectRootElement.Open(projectFile, projectCol)
        ' If located in bin/debug...etc  we take the project file in the normal solution folder to get complete files
        Dim macroProjRoot As ProjectRootElement = Nothing
        If macro.VsProjectFile IsNot Nothing Then
            macroProjRoot = ProjectRootElement.Open(macro.VsProjectFile, projectCol)
        End If

        Try
            ' Set only when exactly one QdvMacroId property exists in the extracted project;
            ' otherwise the exception is swallowed and GetQdvMacroIdFromVsProject later returns
            ' Nothing for this project.
            vsProj.Properties.Single(Function(prop) prop.Name = "QdvMacroId").Value = macro.MacroId
        Catch ex As Exception
        End Try

        ' Code files
        Dim itemGroup = GetOrCreateItemGroupWithItemType(vsProj, "Compile")
        For Each fileItem In macro.CodeFiles
            ' The Include is the file name derived from the hierarchy path, the same path
            ' CopyIncludedFilesToVsProject copies the file to.
            Dim item = AddProjectItem(itemGroup, "Compile", macro.GetRealFileNameWithPath(fileItem.HierarchyPathInProject), macroProjRoot)
            ' SubType and DependentUpon are computed only when there is no source project, because
            ' otherwise the metadata copied from that project already carries them.
            If item IsNot Nothing AndAlso macro.VsProjectFile Is Nothing Then
                If macro.IsFileForm(fileItem) Then
                    item.AddMetadata("SubType", "Form")
                End If
                Dim parentCodeFileName As String = macro.FindParentFileOfDesignerFile(fileItem)
                If parentCodeFileName IsNot Nothing Then
                    item.AddMetadata("DependentUpon", parentCodeFileName)
                End If
            End If
        Next

        ' Embedded resources
        itemGroup = GetOrCreateItemGroupWithItemType(vsProj, "EmbeddedResource")
        For Each fileItem In macro.EmbeddedResources
            AddProjectItem(itemGroup, "EmbeddedResource", macro.GetRealFileNameWithPath(fileItem.HierarchyPathInProject), macroProjRoot)
        Next

        ' Content
        itemGroup = GetOrCreateItemGroupWithItemType(vsProj, "Content")
        For Each fileItem In macro.ContentFiles
            AddProjectItem(itemGroup, "Content", macro.GetRealFileNameWithPath(fileItem.HierarchyPathInProject), macroProjRoot)
        Next

        ' None
        itemGroup = GetOrCreateItemGroupWithItemType(vsProj, "None")
        For Each fileItem In macro.NoneBuildFiles
            AddProjectItem(itemGroup, "None", macro.GetRealFileNameWithPath(fileItem.HierarchyPathInProject), macroProjRoot)
        Next

        ' References
        itemGroup = GetOrCreateItemGroupWithItemType(vsProj, "Reference")
        ' The group is emptied before the macro's references are added, so nothing from the
        ' extracted project's group survives next to them.
        itemGroup.RemoveAllChildren()
        For Each ref In macro.References
            AddReferenceItem(itemGroup, ref)
        Next

        ' COMReferences
        itemGroup = GetOrCreateItemGroupWithItemType(vsProj, "COMReference")
        ' Emptied for the same reason, so only the macro's COM references remain.
        itemGroup.RemoveAllChildren()
        For Each tlbInfo In macro.ComReferences
            AddComReferenceItem(itemGroup, tlbInfo)
        Next

        itemGroup = GetOrCreateItemGroupWithItemType(vsProj, "Import")
        itemGroup.RemoveAllChildren()
        For Each imp In macro.ImportedNamespaces
            ' Imports are plain namespace names with no source project lookup, hence Nothing.
            AddProjectItem(itemGroup, "Import", imp, Nothing)
        Next

        ' Save patched project file
        vsProj.Save(projectFile)
    End Sub

    ''' <summary>
    ''' Each file goes from its RealPath to the path under the project folder used as its Include.
    ''' Code files, embedded resources, content and None files are handled in that order.
    ''' </summary>
    Private Shared Sub CopyIncludedFilesToVsProject(macro As QdvMacro, projectFolder As String)
        ' CodeFiles - *.vb, *.cs
        For Each fileItem In macro.CodeFiles
            Utils.CopyFile(fileItem.RealPath, Path.Combine(projectFolder, macro.GetRealFileNameWithPath(fileItem.HierarchyPathInProject)))
        Next
        ' EmbeddedResources
        For Each fileItem In macro.EmbeddedResources
            Utils.CopyFile(fileItem.RealPath, Path.Combine(projectFolder, macro.GetRealFileNameWithPath(fileItem.HierarchyPathInProject)))
        Next
        'Content files
        For Each fileItem In macro.ContentFiles
            Utils.CopyFile(fileItem.RealPath, Path.Combine(projectFolder, macro.GetRealFileNameWithPath(fileItem.HierarchyPathInProject)))
        Next
        ' None files
        For Each fileItem In macro.NoneBuildFiles
            Utils.CopyFile(fileItem.RealPath, Path.Combine(projectFolder, macro.GetRealFileNameWithPath(fileItem.HierarchyPathInProject)))
        Next
    End Sub

    ''' <summary>
    ''' Follows the same steps as the VB builder with the C# template names and
    ''' Properties\AssemblyInfo.cs. WriteAllText without an encoding writes UTF-8 with no byte order
    ''' mark.
    ''' </summary>
    Private Shared Function CreateCsharpSolutionFromMacro(macro As QdvMacro, solutionFolder As String) As String
        Dim tmpVsProjDesFolder = MethodBase.GetCurrentMethod().DeclaringType.Namespace + ".Resources.ProjectCsharp."
        Dim solutionFile = ExtractFileFromResource(tmpVsProjDesFolder + "MacroProjectCsharp.sln", Path.Combine(solutionFolder, "MacroProjectCsharp.sln"))
        Dim vsProjectFile = ExtractFileFromResource(tmpVsProjDesFolder + "MacroProjectCsharp.csproj", Path.Combine(solutionFolder, "MacroProjectCsharp.csproj"))
        Dim projectAssemblyFile = ExtractFileFromResource(tmpVsProjDesFolder + "Properties.AssemblyInfo.cs", Path.Combine(solutionFolder, "Properties\AssemblyInfo.cs"))

        Dim projectName = NormalizeSolutionProjectNameOrPath(macro.MacroName)
        ' Rename csProj file
        Dim extractedFile = vsProjectFile
        vsProjectFile = Path.Combine(solutionFolder, projectName + Path.GetExtension(extractedFile))
        File.Move(extractedFile, vsProjectFile)
        ' replace project name GUID by a new one
        Dim newCsProjGuid As String = Guid.NewGuid().ToString("B").ToUpper()
        Dim s = File.ReadAllText(vsProjectFile)
        s = s.Replace("{00841198-8698-44EA-A59C-6D10EBC42723}", newCsProjGuid)
        s = s.Replace("MacroProjectCsharp", projectName)
        File.WriteAllText(vsProjectFile, s)
        ' Inject all files and references inside the csProj
        InsertCommonItemsInVsProjectFile(macro, vsProjectFile)

        ' Rename sln file
        extractedFile = solutionFile
        solutionFile = Path.Combine(solutionFolder, projectName + Path.GetExtension(extractedFile))
        File.Move(extractedFile, solutionFile)
        s = File.ReadAllText(solutionFile)
        s = s.Replace("{00841198-8698-44EA-A59C-6D10EBC42723}", newCsProjGuid)
        s = s.Replace("""MacroProjectCsharp""", String.Format("""{0}""", projectName))
        s = s.Replace("""MacroProjectCsharp.csproj""", String.Format("""{0}.csproj""", projectName))
        File.WriteAllText(solutionFile, s)

        ' Rename GUID inside AssemblyInfo.cs file
        Dim newProjGuid As String = Guid.NewGuid().ToString("D")
        s = File.ReadAllText(projectAssemblyFile)
        s = s.Replace("ada69b42-c3ec-467c-8e6f-01f935e70975", newProjGuid)
        s = s.Replace("""MacroProjectCsharp""", String.Format("""{0}""", projectName))
        File.WriteAllText(projectAssemblyFile, s)

        ' Copy included files to the VS project folder
        CopyIncludedFilesToVsProject(macro, solutionFolder)

        Return solutionFile
    End Function

    ''' <summary>
    ''' Returns the group holding the first existing item of that type, so new items join it even if
    ''' it holds other types. When no such item exists, a new empty group is appended to the
    ''' project.
    ''' </summary>
    Private Shared Function GetOrCreateItemGroupWithItemType(projRoot As ProjectRootElement, itemType As String) As ProjectItemGroupElement
        For Each item In projRoot.Items
            If item.ItemType = itemType Then
                Return TryCast(item.Parent, ProjectItemGroupElement)
            End If
        Next
        Return projRoot.AddItemGroup()
    End Function

    ''' <summary>
    ''' A path with no folder part gets a HintPath in the application startup folder; any other path
    ''' keeps its own folder. Example: "Foo.dll" gives Include "Foo" and HintPath
    ''' "&lt;startup&gt;\Foo.dll", while "C:\lib\Foo.dll" gives Include "Foo" and HintPath
    ''' "C:\lib\Foo.dll".
    ''' </summary>
    Private Shared Function AddReferenceItem(itemGroup As ProjectItemGroupElement, referencePath As String) As ProjectItemElement
        Dim refName = Path.GetFileName(referencePath)
        Dim refNameWe = Path.GetFileNameWithoutExtension(referencePath)
        Dim refLocation As String = ""
        ' The lengths are equal only when GetFileName returned the whole string, meaning the path
        ' has no folder part.
        If referencePath.Length = refName.Length Then
            refLocation = CommonUtility.ApplicationStartupPath()
        Else
            refLocation = Path.GetDirectoryName(referencePath)
        End If

        Dim refItem = itemGroup.AddItem("Reference", refNameWe)
        refItem.AddMetadata("HintPath", Path.Combine(refLocation, refName))
        Return refItem
    End Function

    Private Shared Function AddComReferenceItem(itemGroup As ProjectItemGroupElement, tlbInfo As TypeLibInfo) As ProjectItemElement
        ' Writes the same Guid, version and Lcid metadata that GetComReferencesFromVsProject reads
        ' back. The Guid uses the braced "B" form.
        Dim refItem = itemGroup.AddItem("COMReference", tlbInfo.Name)
        refItem.AddMetadata("Guid", tlbInfo.Guid.ToString("B"))
        refItem.AddMetadata("VersionMajor", tlbInfo.VersionMajor.ToString())
        refItem.AddMetadata("VersionMinor", tlbInfo.VersionMinor.ToString())
        refItem.AddMetadata("Lcid", tlbInfo.Lcid.ToString())
        ' "primary" is written when a primary interop assembly is found for the type library, and
        ' "tlbimp" otherwise.
        If tlbInfo.GetPrimaryInteropAssembly() Is Nothing Then
            refItem.AddMetadata("WrapperTool", "tlbimp")
        Else
            refItem.AddMetadata("WrapperTool", "primary")
        End If
        refItem.AddMetadata("Isolated", "False")
        refItem.AddMetadata("EmbedInteropTypes", "True")
        Return refItem
    End Function

    ''' <summary>
    ''' The item is always added. Metadata is copied only when the original project has exactly one
    ''' item with the same type and an Include equal under ordinal, case-sensitive comparison; zero
    ''' or several matches leave the item bare.
    ''' </summary>
    Private Shared Function AddProjectItem(itemGroup As ProjectItemGroupElement, itemType As String, include As String, originalProject As ProjectRootElement) As ProjectItemElement
        Dim projItem = itemGroup.AddItem(itemType, include)
        If originalProject IsNot Nothing Then
            Try
                CopyItemMetadata(originalProject.Items.Single(Function(item) item.ItemType = itemType AndAlso item.Include = include), projItem)
            Catch ex As Exception
            End Try
        End If

        Return projItem
    End Function

    ''' <summary>
    ''' Nothing on either side makes this a no-op. Metadata is appended in source order with
    ''' AddMetadata, so it adds to the destination item and never replaces what is already there.
    ''' </summary>
    Private Shared Sub CopyItemMetadata(srcItem As ProjectItemElement, dstItem As ProjectItemElement)
        If srcItem Is Nothing OrElse dstItem Is Nothing Then
            Return
        End If
        For Each metadata As ProjectMetadataElement In srcItem.Metadata
            dstItem.AddMetadata(metadata.Name, metadata.Value)
        Next
    End Sub

    ''' <summary>
    ''' Replace not allowed project name characters.
    ''' </summary>
    ''' <param name="name">The project name or path</param>
    ''' <returns>The new name or path if characters has been replaced, or the original name</returns>
    Public Shared Function NormalizeSolutionProjectNameOrPath(name As String) As String
        ' The escaped name is then cleaned of each listed character, so any of them still present
        ' becomes "_"; a remaining "A:B#1" becomes "A_B_1".
        name = QDAPI.Common.EscapeToSafeFileName(name)
        ' Replace all not allowed characters for windows file name
        Dim notAllowedChars = "/?:&\*""<>|#%"
        For Each c In notAllowedChars
            name = name.Replace(c, "_"c)
        Next
        Return name
    End Function

    ''' <summary>
    ''' The resource name must match the manifest name exactly. Missing target folders are created,
    ''' and FileMode.Create overwrites an existing file, which matters when the user reuses a
    ''' folder.
    ''' </summary>
    Private Shared Function ExtractFileFromResource(resourceName As String, destFile As String) As String
        Using fs2 As Stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(resourceName)
            Dim dir = Path.GetDirectoryName(destFile)
            If Not Directory.Exists(dir) Then
                Directory.CreateDirectory(dir)
            End If
            Using fs As FileStream = New FileStream(destFile, FileMode.Create, FileAccess.Write)
                fs2.CopyTo(fs)
            End Using
        End Using
        Return destFile
    End Function

    ''' <summary>
    ''' Uri accepts both plain paths and file URIs, and GetFullPath resolves relative segments.
    ''' Trimming separators and upper-casing makes folder comparison ignore case and trailing
    ''' slashes: "c:\app\" and "C:\App" both give "C:\APP".
    ''' </summary>
    Private Shared Function NormalizePath(folderPath As String) As String
        Return Path.GetFullPath(New Uri(folderPath).LocalPath) _
                   .TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) _
                   .ToUpperInvariant()
    End Function
#End Region

End Class
