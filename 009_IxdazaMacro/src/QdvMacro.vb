' Keeps a macro as a private temporary folder of files and loads its metadata from that folder.
' CreateFromMacroContainer fills the folder by unzipping a stored macro. CreateFromVsProject fills
' it by copying project items under prefixed, kind-suffixed names and writing a fresh properties
' XML. Both factories then call InitializeFromTmpFolder, which rescans the folder for code files,
' other items, the project file, the version and the references. The properties XML holds the
' version and the reference list; setters write straight back to it. SaveToMacroContainer zips the
' folder back into the container, the compile methods hand its code files to the container, and
' Dispose deletes the folder.
Imports System.IO
Imports System.Xml
Imports Ixdaza.DynamicCompilation
Imports LorsaTro.Common

Public Class QdvMacro
  Implements IDisposable

  ''' <summary>
  ''' Prefix put before every file name written into the temp folder. CreateFromVsProject sets it
  ''' from the macro ID, and InitializeFromTmpFolder sets it again from the properties file name, so
  ''' both routes end with the same value.
  ''' </summary>
  Private filenamesPrefix As String = ""
  ''' <summary>
  ''' Written as MacroVersionNumber into a newly created properties file, and compared with a loaded
  ''' macro's version to decide whether its code must be updated.
  ''' </summary>
  Private ReadOnly currentUserApiProxyVersion As Integer = -1

#Region "Class API"

  ''' <summary>
  ''' Private, so instances come only from the two Shared factories, which set up the temp folder.
  ''' </summary>
  Private Sub New(currentUserApiProxyVersion As Integer)
    Me.currentUserApiProxyVersion = currentUserApiProxyVersion
  End Sub

#Region "Properties"

  Private _MacroId As String
  Public ReadOnly Property MacroId() As String
    Get
      Return _MacroId
    End Get
  End Property

	Private _MacroIdPrefix As String = Nothing
	Public ReadOnly Property MacroIdPrefix() As String
		Get
			If _MacroIdPrefix Is Nothing Then
				' Keeps whatever RemoveMacroIdPrefix cuts off. For "#MINI#Foo" (9 chars) the rest
				' is "Foo" (3 chars), so the prefix is Substring(0, 6) = "#MINI#". An ID without a
				' leading '#' gives an empty prefix. The result is cached after the first read.
				_MacroIdPrefix = MacroId.Substring(0, MacroId.Length - RemoveMacroIdPrefix(MacroId).Length)
			End If
			Return _MacroIdPrefix
		End Get
	End Property

	Private _MacroName As String
  Public ReadOnly Property MacroName() As String
    Get
      If String.IsNullOrEmpty(_MacroName) Then
        ' Falls back to the ID when no name was given, so callers always get a usable name for zip
        ' and project file names.
        _MacroName = MacroId
      End If
      Return _MacroName
    End Get
  End Property

	Private _Language As MacroLanguage = MacroLanguage.VbNet
	Public ReadOnly Property Language() As MacroLanguage
		Get
			Return _Language
		End Get
	End Property

	Public ReadOnly Property IsMiniMacro As Boolean
		Get
			' A macro counts as mini when it is an event macro or carries the "#MINI#" prefix;
			' CompileMacro returns False for such macros without compiling.
			If IsEventMacro OrElse MacroIdPrefix = "#MINI#" Then
				Return True
			Else
				Return False
			End If
		End Get
	End Property

	Public ReadOnly Property IsEventMacro As Boolean
		Get
			' Event macros are recognised by the "#EVENTS#" prefix, or by a "#NORMAL#" macro with
			' the reserved name, compared case-insensitively; any other prefix gives False.
			If MacroIdPrefix = "#EVENTS#" Then
				Return True
			ElseIf MacroIdPrefix = "#NORMAL#" Then
				If MacroName.Equals("Reserved Name for Events", StringComparison.InvariantCultureIgnoreCase) Then
					Return True
				End If
			End If

			Return False
		End Get
	End Property

	Private _MacroVersion As Integer
  Public Property MacroVersion() As Integer
    Get
      Return _MacroVersion
    End Get
    Set(ByVal value As Integer)
      _MacroVersion = value
      ' The new value is written to the properties file at once. When PropertiesFile is Nothing
      ' the helper does nothing, so the change stays in memory only.
      SetMacroVersionToPropertiesFile(PropertiesFile, value)
    End Set
  End Property

  ''' <summary>
  ''' The item lists start empty, and InitializeFromTmpFolder replaces each one whole after scanning
  ''' the folder.
  ''' </summary>
  Private _CodeFiles As IEnumerable(Of ProjectItemInfo) = New List(Of ProjectItemInfo)
  Public ReadOnly Property CodeFiles() As IEnumerable(Of ProjectItemInfo)
    Get
      Return _CodeFiles
    End Get
  End Property

  Private _EmbeddedResources As IEnumerable(Of ProjectItemInfo) = New List(Of ProjectItemInfo)
	Public ReadOnly Property EmbeddedResources() As IEnumerable(Of ProjectItemInfo)
		Get
			Return _EmbeddedResources
		End Get
	End Property

	Private _ContentFiles As IEnumerable(Of ProjectItemInfo) = New List(Of ProjectItemInfo)
  Public ReadOnly Property ContentFiles() As IEnumerable(Of ProjectItemInfo)
    Get
      Return _ContentFiles
    End Get
  End Property

	Private _NoneBuildFiles As IEnumerable(Of ProjectItemInfo) = New List(Of ProjectItemInfo)
	Public ReadOnly Property NoneBuildFiles() As IEnumerable(Of ProjectItemInfo)
		Get
			Return _NoneBuildFiles
		End Get
	End Property

	Private _VsProjectFile As String
  Public ReadOnly Property VsProjectFile() As String
    Get
      Return _VsProjectFile
    End Get
  End Property

  Private _PropertiesFile As String
  Public ReadOnly Property PropertiesFile() As String
    Get
      Return _PropertiesFile
    End Get
  End Property

  Private _References As IEnumerable(Of String) = New List(Of String)
  Public ReadOnly Property References() As IEnumerable(Of String)
    Get
      Return _References
    End Get
  End Property

  Private _ComReferences As IList(Of TypeLibInfo) = New List(Of TypeLibInfo)
  Public ReadOnly Property ComReferences() As IEnumerable(Of TypeLibInfo)
    Get
      Return _ComReferences
    End Get
  End Property

  ''' <summary>
  ''' Stays Nothing until InitializeFromTmpFolder reads the namespaces from the project file.
  ''' </summary>
  Private _ImportedNamespaces As IEnumerable(Of String) = Nothing
  Public ReadOnly Property ImportedNamespaces() As IEnumerable(Of String)
    Get
      Return _ImportedNamespaces
    End Get
  End Property

  Private _MacroTmpFolder As String
  Public ReadOnly Property MacroTmpFolder() As String
    Get
      Return _MacroTmpFolder
    End Get
  End Property

  Private _UserApiVersion As UserApiVersion
  Private _UserApiVersionComputed As Boolean = False
  Public ReadOnly Property UserApiVersion() As UserApiVersion
    Get
      ' Computed once from the current code files and language, then cached.
      ' InitializeFromTmpFolder reads it only after _CodeFiles is filled; a read before that would
      ' cache a result for an empty file list.
      If Not _UserApiVersionComputed Then
        Dim languageName As String = "VB.NET"
        Select Case Me.Language
          Case MacroLanguage.Csharp
            languageName = "C#"
        End Select
        Dim files As New List(Of String)
        For Each itemInfo In CodeFiles
          files.Add(itemInfo.RealPath)
        Next
        _UserApiVersion = MacroCodeAnalyser.GetUserApiVersionUsedInMacro(MacroTmpFolder, files, languageName)
        _UserApiVersionComputed = True
      End If
      Return _UserApiVersion
    End Get
  End Property

#End Region

#Region "Private Methods"

  ''' <summary>
  ''' Builds a macro from a stored package: it makes a unique temp folder, asks the container to
  ''' write the macro as a zip, expands it, scans the folder, and updates old code when needed.
  ''' </summary>
  Public Shared Function CreateFromMacroContainer(macroName As String, macroID As String, macroContainer As IMacroContainer, currentUserApiProxyVersion As Integer) As QdvMacro
    Dim macro As New QdvMacro(currentUserApiProxyVersion)
    Try
      macro._MacroName = macroName
      macro._MacroId = macroID
      macro._MacroTmpFolder = macroContainer.QdvApi.GeneralTempDirectory
      ' The "N" GUID format is 32 hex digits without hyphens, so each instance gets its own folder
      ' under the API's temp directory.
      macro._MacroTmpFolder = Path.Combine(macro.MacroTmpFolder, "QDV_macro_" & Guid.NewGuid().ToString("N"))
      Directory.CreateDirectory(macro.MacroTmpFolder)
      ' Only the zip file name uses the random fallback. _MacroName has already been stored,
      ' possibly empty, in which case MacroName returns the ID.
      If String.IsNullOrEmpty(macroName) Then
        macroName = "macro" & Guid.NewGuid().ToString("N")
      End If
      Dim zipFile As String = Path.Combine(macro._MacroTmpFolder, QDAPI.Common.EscapeToSafeFileName(macroName) & ".zip")
      macroContainer.GetMacro(macroID, zipFile, True)
      ' GetMacro reports failure only by not writing the zip, so a missing file is turned into an
      ' ArgumentException.
      If Not File.Exists(zipFile) Then Throw New ArgumentException(String.Format("Couldn't extract the macro with ID: {0}.", macroID), "macroID")
      macroContainer.QdvApi.ExpandFile(zipFile, macro._MacroTmpFolder, "*.*", "", True, "", "", False, Nothing)
      ' The zip is removed after expansion so it is not picked up by the folder scans or packed
      ' again on save.
      File.Delete(zipFile)

      macro.InitializeFromTmpFolder()
      ' Macros saved with an older version get their code files rewritten. For example, a stored
      ' version 1 with a current version 3 runs the fix; equal versions skip it. MacroVersion
      ' itself is not changed here.
      If macro.MacroVersion < currentUserApiProxyVersion Then
        Dim languageName As String
        Select Case macro.Language
          Case MacroLanguage.Csharp
            languageName = "C#"
          Case Else
            languageName = "VB.NET"
        End Select
        Dim files As New List(Of String)
        For Each itemInfo In macro.CodeFiles
          files.Add(itemInfo.RealPath)
        Next
        MacroCodeAnalyser.FixQdvManagerStaticPropertiesInMacro(macro.MacroTmpFolder, files, languageName)
      End If
    Catch ex As Exception
      ' On any failure the half-built instance deletes its temp folder before the exception is
      ' rethrown, so the caller never gets a partly loaded macro.
      macro.Dispose()
      Throw ex
    End Try
    Return macro
  End Function

  ''' <summary>
  ''' Builds a macro from a project file: it checks the project belongs to the macro ID, copies
  ''' every item kind into a new temp folder, writes a default properties file with references,
  ''' copies the project file, and scans the result.
  ''' </summary>
  Public Shared Function CreateFromVsProject(macroName As String, macroID As String, projectFile As String, qdvApi As QDAPI.Common, currentUserApiProxyVersion As Integer) As QdvMacro
    Dim macro As New QdvMacro(currentUserApiProxyVersion)
    Try
      Dim vsProjMacroID As String = VsProject.GetQdvMacroIdFromVsProject(projectFile)
      ' A project without a macro ID, or with a different one, is rejected before any files are
      ' copied.
      If vsProjMacroID Is Nothing OrElse vsProjMacroID <> macroID Then
        Throw New ArgumentException(String.Format("The specified project doesn't represent the macro. {0}Macro ID: {1}{0}Project: {2}", ControlChars.NewLine, macroID, projectFile), "macroID, projectFile")
      End If

      macro._MacroName = macroName
      macro._MacroId = macroID
      macro.filenamesPrefix = macroID & "."
      ' "#NORMAL#Calc" gives the prefix "Calc.", while "#MINI#Calc" keeps "#MINI#Calc.". Code
      ' files, items and properties.xml all get this prefix.
      If macro.filenamesPrefix.StartsWith("#NORMAL#") Then
        macro.filenamesPrefix = macro.filenamesPrefix.Substring("#NORMAL#".Length)
      End If
      macro._MacroTmpFolder = qdvApi.GeneralTempDirectory
      macro._MacroTmpFolder = Path.Combine(macro.MacroTmpFolder, "QDV_macro_" & Guid.NewGuid().ToString("N"))
      Directory.CreateDirectory(macro.MacroTmpFolder)
      If String.IsNullOrEmpty(macroName) Then
        macroName = "macro" & Guid.NewGuid().ToString("N")
      End If

      ' The editable flag decides whether project sub-folder paths are flattened when items are
      ' copied.
      Dim editableCheckout As Boolean = VsProject.IsProjectEditableInQdv(projectFile)
      ' Each item kind is copied with its own name marker (none, ";er", ";c", ";n"), and
      ' InitializeFromTmpFolder later uses these markers to sort the files back into lists.
      For Each item As ProjectItemInfo In VsProject.GetCodeFilesFromVsProject(projectFile)
        macro.InsertCodeFile(item, editableCheckout)
      Next
      For Each item As ProjectItemInfo In VsProject.GetEmbeddedResourcesFromVsProject(projectFile)
        macro.InsertEmbeddedResourceFile(item, editableCheckout)
      Next
      For Each item As ProjectItemInfo In VsProject.GetContentFilesFromVsProject(projectFile)
        macro.InsertContentFile(item, editableCheckout)
      Next
      For Each item As ProjectItemInfo In VsProject.GetNoneBuildFilesFromVsProject(projectFile)
        macro.InsertNoneBuildFile(item, editableCheckout)
      Next
      ' The properties file must exist before the reference calls, which quietly exit when the
      ' file is missing. Its name, prefix plus "properties.xml", is what InitializeFromTmpFolder
      ' later reads the prefix back from.
      Dim propFile As String = macro.CreateDefaultPropertiesFile()
      macro.AddReferences(propFile, VsProject.GetReferencesFromVsProject(projectFile))
      macro.AddComReferences(propFile, VsProject.GetComReferencesFromVsProject(projectFile))

      ' The project file is copied last and then normalized; the rescan that follows builds all
      ' properties from the folder alone.
      macro.InsertProjectFile(projectFile)
      macro.InitializeFromTmpFolder()
    Catch ex As Exception
      macro.Dispose()
      Throw ex
    End Try

    Return macro
  End Function

	''' <summary>
	''' Zips the whole temp folder and stores it under MacroId with MacroName. The zip is deleted
	''' before packing and again in Finally, whether the save succeeds or fails.
	''' </summary>
	Public Sub SaveToMacroContainer(macroContainer As IMacroContainer, compileDll As Boolean)
		'Note - The macro name (file name) can not be equal to the macro ID, but without the prefix, when passed to macroContainer.GetMacro. If so the GetMacro call will crash.
		Dim macroTmpZipFile As String = Path.Combine(MacroTmpFolder, QDAPI.Common.EscapeToSafeFileName(MacroName) & ".zip")
		Try
			If File.Exists(macroTmpZipFile) Then File.Delete(macroTmpZipFile)
			macroContainer.QdvApi.StretchDirectory(MacroTmpFolder, macroTmpZipFile)
			macroContainer.SaveMacro(MacroId, macroTmpZipFile, MacroName)
		Finally
			If File.Exists(macroTmpZipFile) Then File.Delete(macroTmpZipFile)
		End Try

		If compileDll Then
			' With compileDll the macro is compiled with an error dialog, and on success it is
			' saved again without compiling, so the stored package also holds the dll written into
			' the temp folder. Any exception here is swallowed, and the first save stands.
			Try : Dim macroTmpDllFile As String = Path.Combine(MacroTmpFolder, MacroId & ".dll")
				Dim macroCompiled As Boolean = CompileMacroVerbose(macroContainer)
				If macroCompiled Then _
					SaveToMacroContainer(macroContainer, False)
			Catch
			End Try
		End If
	End Sub

	''' <summary>
	''' Replaces the assembly references. "System.Xml.dll" (extension compared case-insensitively)
	''' becomes "System.Xml" in the properties file, and "System.Xml.dll" in References. COM
	''' references are left unchanged.
	''' </summary>
	Public Sub SetReferences(references As IEnumerable(Of String))
		Dim refs As New List(Of String)
		For Each ref In references
			If Path.GetExtension(ref).ToLower = ".dll" Then ref = ref.Substring(0, ref.Length - ".dll".Length)

			refs.Add(ref)
		Next
		' Clearing first stops the old <REFERENCE> entries from surviving beside the new ones.
		ClearReferences(PropertiesFile)
		AddReferences(PropertiesFile, refs)
		Dim refs2 As New List(Of String)
		For Each ref In refs
			refs2.Add(ref & ".dll")
		Next
		_References = refs2
	End Sub

	''' <summary>
	''' Removes every &lt;REFERENCE&gt; entry from the properties file. Load or save errors are
	''' ignored, so the file stays unchanged.
	''' </summary>
	Private Sub ClearReferences(propsFile As String)
		If Not String.IsNullOrEmpty(propsFile) Then
			Try
				Dim xmlDoc As New XmlDocument
				xmlDoc.Load(propsFile)
				Dim filterStr As String = "/NewDataSet/MacroData[StartupClass='<REFERENCE>']"
				Dim refsNodes As XmlNodeList = xmlDoc.SelectNodes(filterStr)
				' The matched nodes are copied into a list first, so removing them does not
				' disturb the enumeration of the query result.
				Dim list As New List(Of XmlNode)
				For Each xmlNode As XmlNode In refsNodes
					list.Add(xmlNode)
				Next
				For Each xmlNode In list
					xmlNode.ParentNode.RemoveChild(xmlNode)
				Next
				xmlDoc.Save(propsFile)
			Catch ex As Exception
			End Try
		End If
	End Sub

	''' <summary>
	''' Compiles without any UI. The dll is named after the ID without its prefix ("#MINI#Foo" gives
	''' Foo.dll) and goes into the temp folder. Success means the container returned an empty error
	''' collection.
	''' </summary>
	Public Function CompileMacro(macroContainer As IMacroContainer, compileOptions As CompileOptions) As Boolean
		If IsMiniMacro Then Return False
		' Compile the macro
		Dim macroDllName As String = RemoveMacroIdPrefix(MacroId)
		Dim macroDllPath As String = Path.Combine(MacroTmpFolder, macroDllName & ".dll")
		Dim languageName As String
		Select Case Language
			Case MacroLanguage.Csharp
				languageName = "C#"
			Case Else
				languageName = "VB.NET"
		End Select
		Dim c(CodeFiles.Count - 1) As String
		Dim i As Integer = 0
		For Each itemInfo In CodeFiles
			c(i) = itemInfo.RealPath
			i += 1
		Next
		Dim refs As New Dictionary(Of String, String)
		' The dictionary is keyed by file name without extension, so "System.Xml.dll" becomes
		' "System.Xml", and repeated names collapse into one entry.
		For Each refName In References
			refs(Path.GetFileNameWithoutExtension(refName)) = ""
		Next
		Dim compWithRefErrors As Boolean = False
		Dim compileErrors As System.CodeDom.Compiler.CompilerErrorCollection = Nothing
		macroContainer.CompileMacro(MacroName, MacroTmpFolder, c, macroDllName, languageName, macroDllPath, refs, compileOptions, compileErrors, compWithRefErrors, True)
		Dim compilationError As Boolean = False
		If compileErrors.Count > 0 Then compilationError = True
		Return Not compilationError
	End Function

	''' <summary>
	''' Same inputs as CompileMacro but with CompileOptions.Normal, and any compiler errors are
	''' shown in a dialog owned by the active window.
	''' </summary>
	Private Function CompileMacroVerbose(macroContainer As IMacroContainer) As Boolean
		' Compile the macro
		Dim macroDllName As String = RemoveMacroIdPrefix(MacroId)
		Dim macroDllPath As String = Path.Combine(MacroTmpFolder, macroDllName & ".dll")
		Dim errorMessage() As String = Nothing
		Dim languageName As String
		Select Case Language
			Case MacroLanguage.Csharp
				languageName = "C#"
			Case Else
				languageName = "VB.NET"
		End Select
		Dim c(CodeFiles.Count - 1) As String
		Dim i As Integer = 0
		For Each itemInfo In CodeFiles
			c(i) = itemInfo.RealPath
			i += 1
		Next
		Dim refs As New Dictionary(Of String, String)
		For Each refName In References
			refs(Path.GetFileNameWithoutExtension(refName)) = ""
		Next
		Dim compWithRefErrors As Boolean = False
		Dim compileErrors As System.CodeDom.Compiler.CompilerErrorCollection = Nothing
		macroContainer.CompileMacro(MacroName, MacroTmpFolder, c, macroDllName, languageName, macroDllPath, refs, CompileOptions.Normal, compileErrors, compWithRefErrors, False)
		Dim compilationError As Boolean = False

		If Not IsNothing(errorMessage) Then
			System.Windows.Forms.MessageBox.Show(Utils.ShowActiveWindow, errorMessage(0), "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
			QDAPI.Common.MsgBox(errorMessage(0), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "", Nothing)
			compilationError = True
		End If
		If compileErrors.Count > 0 Then
			compilationError = True
			Dim frmOwner As System.Windows.Forms.Form = Utils.ShowActiveWindow
			' FilePrefix is the dll name plus ".", matching the prefixed names of the code files
			' in the temp folder.
			Dim frm As New CompileErrorsListDlg With {.FilePrefix = macroDllName & ".", .CompilerErrors = compileErrors}
			frm.ShowDialog(frmOwner)
		End If
		Return Not compilationError
	End Function

  ''' <summary>
  ''' Removes a leading "#...#" tag through its second '#'. "#MINI#Foo" gives "Foo", "##Foo" gives
  ''' "Foo", and "#Foo" (no second '#') and "Foo" come back unchanged.
  ''' </summary>
  Private Function RemoveMacroIdPrefix(macroId As String) As String
    If macroId.StartsWith("#") AndAlso macroId.Length > 1 Then
      Dim pos As Integer = macroId.IndexOf("#"c, 1)
      If pos >= 0 Then
        macroId = macroId.Substring(pos + 1)
      End If
    End If
    Return macroId
  End Function

#End Region

#End Region

#Region "GUI-Presentation Members"

  ''' <summary>
  ''' Verifica si el archivo del proyecto que le pasamos corresponde a un archivo Designer.
  ''' <para>
  ''' En esta aplicación asumimos que se llaman así sólo los definen de esta forma.
  ''' </para>
  ''' </summary>
  ''' <param name="file">Información del proyecto.</param>
  ''' <returns>Retorna True cuando el archivo es Designer, de lo contrario retorna False.</returns>
  Public Function IsFileDesigner(file As ProjectItemInfo) As Boolean
    ' Checks the real name, after the prefix, kind marker and ".FORM" are removed, so
    ' "Calc.Form1.FORM.Designer.vb" becomes "Form1.Designer" and matches. The check is
    ' case-sensitive.
    Return Path.GetFileNameWithoutExtension(GetRealFileNameWithPath(file.RealPath)).EndsWith(".Designer")
  End Function

  ''' <summary>
  ''' Comprueba si el archivo que le pasamos es un Windows Form.
  ''' </summary>
  ''' <param name="file">La ruta del archivo.</param>
  ''' <returns>Retorna True cuando es un Windows Form, de lo contrario retorna False.</returns>
  Public Function IsFileForm(file As ProjectItemInfo) As Boolean
    ' Checks the raw file name, so the ".FORM" marker is still present: "Calc.Form1.FORM.vb" gives
    ' "Calc.Form1.FORM", which matches.
    Return Path.GetFileNameWithoutExtension(file.RealPath).EndsWith(".FORM")
  End Function

  ''' <summary>
  ''' Returns the parent code file's real path relative to the designer file's folder, or Nothing
  ''' when the file is not a designer or no parent is found among CodeFiles.
  ''' </summary>
  Public Function FindParentFileOfDesignerFile(file As ProjectItemInfo) As String
    Dim parentInfo As ProjectItemInfo = FindParentInfoOfDesignerFile(file)
    If parentInfo Is Nothing Then Return Nothing

    Dim filePath As String = Path.GetDirectoryName(file.RealPath)

    Return ProjectItemInfo.GetRelativePath(GetRealFileNameWithPath(parentInfo.RealPath), filePath)
  End Function

	''' <summary>
	''' Dado un archivo designer le buscamos el item del proyecto
	''' </summary>
	''' <param name="file">La información del archivo proyecto.</param>
	Private Function FindParentInfoOfDesignerFile(file As ProjectItemInfo) As ProjectItemInfo
		If Not IsFileDesigner(file) Then Return Nothing

		Dim designerFile As String = GetRealFileNameWithPath(file.RealPath) 'retorna el archivo designer en nombre correcto.
		Dim ext As String = Path.GetExtension(designerFile)
		' For "X\Form1.Designer.vb" the ext is ".vb", and cutting ".Designer.vb" then adding ".vb"
		' gives "X\Form1.vb". The value is lowercased, so the match against code files ignores
		' case.
		Dim itemFile As String = designerFile.Substring(0, designerFile.Length() - (".Designer" & ext).Length())
		itemFile &= ext
		itemFile = itemFile.ToLower()

		For Each itemInfo In CodeFiles
			If GetRealFileNameWithPath(itemInfo.RealPath).ToLower = itemFile Then Return itemInfo
		Next

		Return Nothing
	End Function

	''' <summary>
	''' Turns a stored name back into its project name: it drops the prefix, cuts at the first ';'
	''' to remove the kind marker, and for files in the macro's language removes ".FORM".
	''' "Calc.Form1.FORM.Designer.vb" becomes "Form1.Designer.vb", and "Calc.logo.png;er" becomes
	''' "logo.png".
	''' </summary>
	Private Function GetRealFileName(filepath As String) As String
    Dim fileNameCandidate As String = RemoveFilePrefix(Path.GetFileName(filepath))
    Dim pos As Integer = fileNameCandidate.IndexOf(";"c)
    ' pos > 0 rather than >= 0, so a name that starts with ';' is not cut to nothing.
    If pos > 0 Then fileNameCandidate = fileNameCandidate.Substring(0, pos)
    Dim ext As String = ".vb"
    If Me.Language = MacroLanguage.Csharp Then ext = ".cs"
    If Path.GetExtension(fileNameCandidate).ToLower = ext Then
      Dim name As String = fileNameCandidate.Substring(0, fileNameCandidate.Length - ext.Length)
      Dim isForm As Boolean = False
      If name.EndsWith(".FORM") Then
        isForm = True
        name = name.Substring(0, name.Length - ".FORM".Length)
      ElseIf name.EndsWith(".FORM.Designer") Then
        isForm = True
        name = name.Substring(0, name.Length - ".FORM.Designer".Length)
        name &= ".Designer"
      End If
      If isForm Then fileNameCandidate = name & ext
    End If
    Return fileNameCandidate
  End Function

  Public Function GetRealFileNameWithPath(filepath As String) As String
    Return Path.Combine(Path.GetDirectoryName(filepath), GetRealFileName(filepath))
  End Function

  Private Function RemoveFilePrefix(filepath As String) As String
    Dim dirPath As String = Path.GetDirectoryName(filepath)
    Dim filename As String = Path.GetFileName(filepath)
    ' Acts only on the file name part, and only when the prefix is really there, so names without
    ' it pass through unchanged.
    If filename.StartsWith(filenamesPrefix) Then
      filename = filename.Substring(filenamesPrefix.Length)
    End If
    Return Path.Combine(dirPath, filename)
  End Function

  Private Function InsertFilePrefix(filepath As String) As String
    Dim dirPath As String = Path.GetDirectoryName(filepath)
    Dim filename As String = Path.GetFileName(filepath)
    ' Does not add the prefix twice, so an item already named with the prefix keeps a single one.
    If Not filename.StartsWith(filenamesPrefix) Then
      filename = filenamesPrefix & filename
    End If
    Return Path.Combine(dirPath, filename)
  End Function

  ''' <summary>
  ''' Copies a code file to its place in the temp folder and returns that path, or Nothing when the
  ''' source is missing. This is the inverse of GetRealFileName.
  ''' </summary>
  Private Function InsertCodeFile(srcFile As ProjectItemInfo, flatten As Boolean) As String
    Dim destFile As String = Nothing
    If File.Exists(srcFile.RealPath) Then
      destFile = srcFile.HierarchyPathInProject
      If flatten Then destFile = VsProject.FlattenProjectHierarchyPath(destFile)
      destFile = InsertFilePrefix(destFile)
			' Form files get the ".FORM" marker before the extension, or before ".Designer" plus
			' the extension. "Forms\Calc.Form1.Designer.vb" with ".FORM.Designer" metadata becomes
			' "Forms\Calc.Form1.FORM.Designer.vb".
			If srcFile.Metadata.ContainsKey("IsQdvForm") Then
				Dim fileExt As String = Path.GetExtension(destFile)
				Dim pos As Integer
				If srcFile.Metadata("IsQdvForm") = ".FORM.Designer" Then
					pos = destFile.Length - (".Designer" & fileExt).Length
				Else
					pos = destFile.Length - fileExt.Length
				End If
				destFile = destFile.Insert(pos, ".FORM")
			End If
			destFile = Path.Combine(MacroTmpFolder, destFile)
      Utils.CopyFile(srcFile.RealPath, destFile)
    End If
    Return destFile
  End Function

  Private Function InsertEmbeddedResourceFile(srcFile As ProjectItemInfo, flatten As Boolean) As String
    Dim destFile As String = Nothing
    If File.Exists(srcFile.RealPath) Then
      destFile = srcFile.HierarchyPathInProject
      If flatten Then destFile = VsProject.FlattenProjectHierarchyPath(destFile)
      destFile = InsertFilePrefix(destFile)
      ' The ";er" marker comes after the full name, such as "Calc.logo.png;er".
      ' InitializeFromTmpFolder finds these with "*.*;er", and GetRealFileName removes the marker.
      destFile &= ";er"
      destFile = Path.Combine(MacroTmpFolder, destFile)
      Utils.CopyFile(srcFile.RealPath, destFile)
    End If
    Return destFile
  End Function

  Private Function InsertContentFile(srcFile As ProjectItemInfo, flatten As Boolean) As String
    Dim destFile As String = Nothing
    If File.Exists(srcFile.RealPath) Then
      destFile = srcFile.HierarchyPathInProject
      If flatten Then destFile = VsProject.FlattenProjectHierarchyPath(destFile)
      destFile = InsertFilePrefix(destFile)
      ' ";c" marks content files for the "*.*;c" scan.
      destFile &= ";c"
      destFile = Path.Combine(MacroTmpFolder, destFile)
      Utils.CopyFile(srcFile.RealPath, destFile)
    End If
    Return destFile
  End Function

  Private Function InsertNoneBuildFile(srcFile As ProjectItemInfo, flatten As Boolean) As String
    Dim destFile As String = Nothing
    If File.Exists(srcFile.RealPath) Then
      destFile = srcFile.HierarchyPathInProject
      If flatten Then destFile = VsProject.FlattenProjectHierarchyPath(destFile)
      destFile = InsertFilePrefix(destFile)
      ' ";n" marks non-build files for the "*.*;n" scan.
      destFile &= ";n"
      destFile = Path.Combine(MacroTmpFolder, destFile)
      Utils.CopyFile(srcFile.RealPath, destFile)
    End If
    Return destFile
  End Function

  ''' <summary>
  ''' The project file goes to the folder root under its own name, without the prefix, overwriting
  ''' any copy. InitializeFromTmpFolder may rename it to MacroName plus the project extension.
  ''' </summary>
  Private Function InsertProjectFile(srcProjFile As String) As String
    Dim destFile As String = Nothing
    If File.Exists(srcProjFile) Then
      destFile = Path.GetFileName(srcProjFile)
      destFile = Path.Combine(MacroTmpFolder, destFile)
      File.Copy(srcProjFile, destFile, True)
      VsProject.NormalizeAllFilesInVsProject(destFile)
    End If
    Return destFile
  End Function

  ''' <summary>
  ''' Writes a NewDataSet root with one MacroData entry: StartupClass "Startup", the macro name, the
  ''' current proxy version and empty comments. Errors are swallowed, and the path is returned even
  ''' if nothing was written.
  ''' </summary>
  Private Function CreateDefaultPropertiesFile() As String
    Dim propsFile As String = Nothing
    Try
      propsFile = filenamesPrefix & "properties.xml"
      propsFile = Path.Combine(MacroTmpFolder, propsFile)
      If File.Exists(propsFile) Then File.Delete(propsFile)

      ' Create the Document and Root Elements
      Dim xmlDoc As New XmlDocument
      Dim xmlDeclaration As XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", "UTF-8", "yes")
      xmlDoc.AppendChild(xmlDeclaration)
      Dim nodeRoot As XmlNode = xmlDoc.CreateElement("NewDataSet")
      xmlDoc.AppendChild(nodeRoot)
      Dim nodeParent As XmlNode = xmlDoc.CreateElement("MacroData")
      nodeRoot.AppendChild(nodeParent)

      ' Add Startup Class to XML
      nodeRoot = nodeParent
      nodeParent = xmlDoc.CreateElement("StartupClass")
      nodeParent.InnerText = "Startup"
      nodeRoot.AppendChild(nodeParent)

      ' Add Macro Name to XML
      nodeParent = xmlDoc.CreateElement("_MacroName")
      nodeParent.InnerText = MacroName
      nodeRoot.AppendChild(nodeParent)

      nodeParent = xmlDoc.CreateElement("MacroVersionNumber")
      nodeParent.InnerText = currentUserApiProxyVersion.ToString()
      nodeRoot.AppendChild(nodeParent)

      ' Add Macro Comments to XML
      nodeParent = xmlDoc.CreateElement("MacroComments")
      nodeRoot.AppendChild(nodeParent)

      xmlDoc.Save(propsFile)
    Catch ex As Exception
    End Try
    Return propsFile
  End Function

	''' <summary>
	''' Appends one MacroData entry per assembly, with StartupClass "&lt;REFERENCE&gt;" and version
	''' "0"; these entries are what GetReferencesFromPropertiesFile and ClearReferences select.
	''' Duplicates are not checked here; the reader drops them.
	''' </summary>
	Private Sub AddReferences(propFile As String, references As IEnumerable(Of String))
		Try
			If Not File.Exists(propFile) Then Exit Sub
			Dim xmlDoc As New XmlDocument
			xmlDoc.Load(propFile)
			Dim nodeData As XmlNode = xmlDoc.SelectSingleNode("/NewDataSet")
			For Each reference In references
				' Add Macro Data Section to XML
				Dim nodeParent As XmlNode = xmlDoc.CreateElement("MacroData")
				nodeData.AppendChild(nodeParent)
				' Add Startup Class to XML
				Dim nodeChild As XmlNode = xmlDoc.CreateElement("StartupClass")
				nodeChild.InnerText = "<REFERENCE>"
				nodeParent.AppendChild(nodeChild)
				' Add Assembly Name to XML
				nodeChild = xmlDoc.CreateElement("_MacroName")
				nodeChild.InnerText = reference
				nodeParent.AppendChild(nodeChild)
				' Add Assembly Version to XML
				nodeChild = xmlDoc.CreateElement("MacroVersionNumber")
				nodeChild.InnerText = "0"
				nodeParent.AppendChild(nodeChild)
				' Add Assembly Comments to XML
				nodeChild = xmlDoc.CreateElement("MacroComments")
				nodeParent.AppendChild(nodeChild)
			Next
			xmlDoc.Save(propFile)
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' COM references use "&lt;COM_REFERENCE&gt;". _MacroName stores the UniqueKey that
	''' TypeLibInfo.CreateInfo parses back when reading, and MacroComments stores the readable name.
	''' </summary>
	Private Sub AddComReferences(propFile As String, comReferences As IEnumerable(Of TypeLibInfo))
		Try
			If Not File.Exists(propFile) Then Exit Sub
			Dim xmlDoc As New XmlDocument
			xmlDoc.Load(propFile)
			Dim nodeData As XmlNode = xmlDoc.SelectSingleNode("/NewDataSet")
			For Each refInfo In comReferences
				' Add Macro Data Section to XML
				Dim nodeParent As XmlNode = xmlDoc.CreateElement("MacroData")
				nodeData.AppendChild(nodeParent)
				' Add Startup Class to XML
				Dim nodeChild As XmlNode = xmlDoc.CreateElement("StartupClass")
				nodeChild.InnerText = "<COM_REFERENCE>"
				nodeParent.AppendChild(nodeChild)
				' Add Assembly Name to XML
				nodeChild = xmlDoc.CreateElement("_MacroName")
				nodeChild.InnerText = refInfo.UniqueKey
				nodeParent.AppendChild(nodeChild)
				' Add Assembly Version to XML
				nodeChild = xmlDoc.CreateElement("MacroVersionNumber")
				nodeChild.InnerText = "0"
				nodeParent.AppendChild(nodeChild)
				' Add Assembly Comments to XML
				nodeChild = xmlDoc.CreateElement("MacroComments")
				nodeChild.InnerText = refInfo.Name
				nodeParent.AppendChild(nodeChild)
			Next
			xmlDoc.Save(propFile)
		Catch ex As Exception
		End Try
	End Sub

  ''' <summary>
  ''' Builds every property from the folder's contents. The order matters: the properties file and
  ''' prefix come first, then language and code files, then the other item kinds, the project file,
  ''' the version, and finally references, which need UserApiVersion and therefore the code files.
  ''' </summary>
  Private Sub InitializeFromTmpFolder()
    Dim files() As String
    files = Directory.GetFiles(MacroTmpFolder, "*.properties.xml", SearchOption.TopDirectoryOnly)
    If files.Length > 0 Then
      _PropertiesFile = files(0)
      ' "Calc.properties.xml" loses two extensions, giving "Calc", then "." is added to make
      ' "Calc.". When several files match, only the first one returned is used.
      filenamesPrefix = Path.GetFileNameWithoutExtension(_PropertiesFile)
      filenamesPrefix = Path.GetFileNameWithoutExtension(filenamesPrefix)
      filenamesPrefix &= "."
    Else
      _PropertiesFile = Nothing
    End If

    ' The language is C# if any .cs file exists anywhere in the tree; otherwise it is VB.NET, and
    ' the .vb files become the code files.
    _Language = MacroLanguage.Csharp
    files = Directory.GetFiles(MacroTmpFolder, "*.cs", SearchOption.AllDirectories)
    If files.Length = 0 Then
      _Language = MacroLanguage.VbNet
      files = Directory.GetFiles(MacroTmpFolder, "*.vb", SearchOption.AllDirectories)
    End If
    Dim list As New List(Of ProjectItemInfo)
    For Each file As String In files
      list.Add(New ProjectItemInfo(file, MacroTmpFolder))
    Next
    _CodeFiles = list

    files = Directory.GetFiles(MacroTmpFolder, "*.*;er", SearchOption.AllDirectories)
    list = New List(Of ProjectItemInfo)
    For Each file As String In files
      list.Add(New ProjectItemInfo(file, MacroTmpFolder))
    Next
    _EmbeddedResources = list

    files = Directory.GetFiles(MacroTmpFolder, "*.*;c", SearchOption.AllDirectories)
    list = New List(Of ProjectItemInfo)
    For Each file As String In files
      list.Add(New ProjectItemInfo(file, MacroTmpFolder))
    Next
    _ContentFiles = list

    files = Directory.GetFiles(MacroTmpFolder, "*.*;n", SearchOption.AllDirectories)
    list = New List(Of ProjectItemInfo)
    For Each file As String In files
      list.Add(New ProjectItemInfo(file, MacroTmpFolder))
    Next
    _NoneBuildFiles = list


    Dim projname As String = MacroName
    Dim projext As String
    If Language = MacroLanguage.Csharp Then
      projname &= ".csproj"
      projext = "*.csproj"
    Else
      projname &= ".vbproj"
      projext = "*.vbproj"
    End If
    projname = Path.Combine(MacroTmpFolder, projname)
    ' The project file is expected at the root as MacroName plus .vbproj or .csproj. Otherwise the
    ' first top-level project file is renamed to that name. If the rename fails, or there is no
    ' project file, VsProjectFile is Nothing.
    If File.Exists(projname) Then
      _VsProjectFile = projname
    Else
      files = Directory.GetFiles(MacroTmpFolder, projext, SearchOption.TopDirectoryOnly)
      If files.Count > 0 Then
        Try
          File.Move(files(0), projname)
        Catch ex As Exception
        End Try
      End If
      If File.Exists(projname) Then
        _VsProjectFile = projname
      Else
        _VsProjectFile = Nothing
      End If
    End If

    _MacroVersion = GetMacroVersionFromPropertiesFile(PropertiesFile)

    Dim references As List(Of String) = GetReferencesFromPropertiesFile(PropertiesFile)
    ' The stored list is adjusted for the macro's API version, then the language's runtime library
    ' is added if missing, and each name gets ".dll" for the References list.
    MacroCodeAnalyser.FixReferencedLibrariesIfNeeded(references, UserApiVersion, False, -1D)
    Select Case Language
      Case MacroLanguage.VbNet
        If Not references.Contains("Microsoft.VisualBasic") Then references.Add("Microsoft.VisualBasic")
      Case MacroLanguage.Csharp
        If Not references.Contains("Microsoft.Csharp") Then references.Add("Microsoft.Csharp")
    End Select

    Dim refs As New List(Of String)
    For Each ref In references
      refs.Add(ref & ".dll")
    Next
    _References = refs

    Dim comRefs As List(Of TypeLibInfo) = GetComReferencesFromPropertiesFile(PropertiesFile)
    _ComReferences = comRefs

    _ImportedNamespaces = VsProject.GetImportedNamespaces(VsProjectFile)

  End Sub

#Region "Manage MacroData data"

  ''' <summary>
  ''' Returns 1 when there is no properties file, no version node, or the file or number cannot be
  ''' read. It prefers the Startup entry's version and otherwise takes the first MacroVersionNumber
  ''' found in any MacroData entry.
  ''' </summary>
  Private Function GetMacroVersionFromPropertiesFile(propsFile As String) As Integer
    Dim macroVersion As Integer = 1
    If String.IsNullOrEmpty(propsFile) Then
      Return macroVersion
    End If
    Try
      Dim xmlDoc As New XmlDocument
      xmlDoc.Load(propsFile)
      Dim filterStr As String = "/NewDataSet/MacroData[StartupClass='Startup']/MacroVersionNumber"
      Dim xmlNode As XmlNode = xmlDoc.SelectSingleNode(filterStr)
      If xmlNode Is Nothing Then
        filterStr = "/NewDataSet/MacroData/MacroVersionNumber"
        xmlNode = xmlDoc.SelectSingleNode(filterStr)
      End If
      If xmlNode IsNot Nothing Then
        macroVersion = Integer.Parse(xmlNode.InnerText)
      End If
    Catch ex As Exception
    End Try
    Return macroVersion
  End Function

  ''' <summary>
  ''' Uses the same lookup as the getter. The Integer from MacroVersion is widened to Decimal and
  ''' written as text. The file is saved even when no node was found, and any error leaves it
  ''' unchanged.
  ''' </summary>
  Private Sub SetMacroVersionToPropertiesFile(propsFile As String, macroVersion As Decimal)
    If Not String.IsNullOrEmpty(propsFile) Then
      Try
        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(propsFile)
        Dim filterStr As String = "/NewDataSet/MacroData[StartupClass='Startup']/MacroVersionNumber"
        Dim xmlNode As XmlNode = xmlDoc.SelectSingleNode(filterStr)
        If xmlNode Is Nothing Then
          filterStr = "/NewDataSet/MacroData/MacroVersionNumber"
          xmlNode = xmlDoc.SelectSingleNode(filterStr)
        End If
        If xmlNode IsNot Nothing Then
          xmlNode.InnerText = macroVersion.ToString
        End If
        xmlDoc.Save(propsFile)
      Catch ex As Exception
      End Try
    End If
  End Sub

	''' <summary>
	''' Returns the names of &lt;REFERENCE&gt; entries in file order, keeping only the first of any
	''' duplicates. It returns an empty list when there is no file or the file cannot be loaded.
	''' </summary>
	Private Function GetReferencesFromPropertiesFile(propsFile As String) As List(Of String)
		Dim result As New List(Of String)
		If String.IsNullOrEmpty(propsFile) Then
			Return result
		End If
		Try
			Dim xmlDoc As New XmlDocument
			xmlDoc.Load(propsFile)
			Dim filterStr As String = "/NewDataSet/MacroData[StartupClass='<REFERENCE>']/_MacroName"
			Dim xmlNodeList As XmlNodeList = xmlDoc.SelectNodes(filterStr)
			For Each n As XmlNode In xmlNodeList
				Dim ref As String = n.InnerText
				If Not result.Contains(ref) Then result.Add(ref)
			Next
		Catch ex As Exception
		End Try
		Return result
	End Function

	''' <summary>
	''' Each stored key is parsed back into a TypeLibInfo, and keys that CreateInfo returns Nothing
	''' for are skipped.
	''' </summary>
	Private Function GetComReferencesFromPropertiesFile(propsFile As String) As List(Of TypeLibInfo)
		Dim result As New List(Of TypeLibInfo)
		If String.IsNullOrEmpty(propsFile) Then
			Return result
		End If
		Try
			Dim xmlDoc As New XmlDocument
			xmlDoc.Load(propsFile)
			Dim filterStr As String = "/NewDataSet/MacroData[StartupClass='<COM_REFERENCE>']/_MacroName"
			Dim xmlNodeList As XmlNodeList = xmlDoc.SelectNodes(filterStr)
			For Each n As XmlNode In xmlNodeList
				Dim refInfo As TypeLibInfo = TypeLibInfo.CreateInfo(n.InnerText)
				If Not refInfo Is Nothing Then result.Add(refInfo)
			Next
		Catch ex As Exception
		End Try
		Return result
	End Function

#End Region

  ''' <summary>
  ''' Starts from an empty list, so the result holds only what FixReferencedLibrariesIfNeeded adds
  ''' for the current UserApiVersion.
  ''' </summary>
  Private Function GetDefaultReferences() As List(Of String)
    Dim references As New List(Of String)
    MacroCodeAnalyser.FixReferencedLibrariesIfNeeded(references, UserApiVersion, False, -1D)
    Return references
  End Function

#End Region

#Region "IDisposable Support"
  ''' <summary>
  ''' Makes sure the folder deletion is tried only on the first Dispose call.
  ''' </summary>
  Private disposedValue As Boolean ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not disposedValue Then
      ' Deletes the whole temp tree, including extracted files and any compiled dll. After this,
      ' the paths in CodeFiles and the other lists no longer exist.
      If _MacroTmpFolder IsNot Nothing AndAlso Directory.Exists(_MacroTmpFolder) Then
        Directory.Delete(MacroTmpFolder, True)
      End If
    End If
    disposedValue = True
  End Sub

#Region " IDisposable Support "

  ''' <summary>
  ''' Called by the factories on failure and by owners when they are done. A second call does
  ''' nothing.
  ''' </summary>
  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region

#End Region
End Class
