Imports System.IO
Imports System.IO.Compression
Imports System.Xml

''' <summary>
''' The macro as a package file (the zip the macro owners store): opened from a zip file on disk,
''' its compiled dll, and written back to a zip file.
''' </summary>
Partial Public Class QdvMacro

	''' <summary>
	''' The macro ID without its "#...#" prefix: "#NORMAL#Calc" gives "Calc".
	''' </summary>
	Public ReadOnly Property MacroIdWithoutPrefix() As String
		Get
			Return RemoveMacroIdPrefix(MacroId)
		End Get
	End Property

	''' <summary>
	''' Where the dll of the macro is compiled to: the temporary folder, named after the macro ID
	''' without its prefix (as CompileMacro does).
	''' </summary>
	Public ReadOnly Property MacroDllPath() As String
		Get
			Return Path.Combine(MacroTmpFolder, MacroIdWithoutPrefix & ".dll")
		End Get
	End Property

	''' <summary>
	''' The dll the package holds, Nothing when it holds none.
	''' </summary>
	Public ReadOnly Property MacroExistingDllPath() As String
		Get
			If MacroTmpFolder Is Nothing OrElse Not Directory.Exists(MacroTmpFolder) Then Return Nothing
			Return Directory.GetFiles(MacroTmpFolder, "*.dll", SearchOption.TopDirectoryOnly).FirstOrDefault()
		End Get
	End Property

	''' <summary>
	''' The password hash the package was exported with (properties file), Nothing when it has none.
	''' </summary>
	Public ReadOnly Property MacroPasswordHash() As String
		Get
			If String.IsNullOrEmpty(PropertiesFile) OrElse Not File.Exists(PropertiesFile) Then Return Nothing
			Try
				Dim xmlDoc As New XmlDocument
				xmlDoc.Load(PropertiesFile)
				Dim xmlNode As XmlNode = xmlDoc.SelectSingleNode("/NewDataSet/MacroData[StartupClass='Startup']/MacroPasswordHash")
				If xmlNode IsNot Nothing AndAlso xmlNode.InnerText <> "" Then Return xmlNode.InnerText
			Catch ex As Exception
			End Try
			Return Nothing
		End Get
	End Property

	''' <summary>
	''' A macro is edited in the program's own editor unless its Visual Studio project holds files
	''' that editor does not handle (embedded resources, content or none files).
	''' </summary>
	Public Function IsMacroEditableInQdv() As Boolean
		If String.IsNullOrEmpty(VsProjectFile) OrElse Not File.Exists(VsProjectFile) Then Return True
		Return VsProject.IsProjectEditableInQdv(VsProjectFile)
	End Function

	''' <summary>
	''' Deletes the compiled dlls of the temporary folder, so that the next compiling writes a new one.
	''' </summary>
	Public Sub CleanCompiledDll()
		If MacroTmpFolder Is Nothing OrElse Not Directory.Exists(MacroTmpFolder) Then Return
		For Each dllFile As String In Directory.GetFiles(MacroTmpFolder, "*.dll", SearchOption.TopDirectoryOnly)
			Try
				File.Delete(dllFile)
			Catch ex As Exception
			End Try
		Next
	End Sub

	''' <summary>
	''' Packs the temporary folder (code, properties, project, dll) into zipFile. A password hash,
	''' when given, is kept in the properties file of the package.
	''' </summary>
	Public Sub ExportToZipFile(zipFile As String, passwordHash As String, overwrite As Boolean)
		If File.Exists(zipFile) Then
			If Not overwrite Then Throw New IOException(String.Format("The file {0} already exists.", zipFile))
			File.Delete(zipFile)
		End If
		If Not String.IsNullOrEmpty(passwordHash) Then SetPasswordHashToPropertiesFile(PropertiesFile, passwordHash)
		Dim zipFolder As String = Path.GetDirectoryName(Path.GetFullPath(zipFile))
		If Not Directory.Exists(zipFolder) Then Directory.CreateDirectory(zipFolder)
		Using archive As ZipArchive = System.IO.Compression.ZipFile.Open(zipFile, ZipArchiveMode.Create)
			For Each packedFile As String In Directory.GetFiles(MacroTmpFolder, "*", SearchOption.AllDirectories)
				' a package written into the folder itself is not packed into itself
				If String.Equals(Path.GetFullPath(packedFile), Path.GetFullPath(zipFile), StringComparison.OrdinalIgnoreCase) Then Continue For
				Dim entryName As String = packedFile.Substring(MacroTmpFolder.TrimEnd(Path.DirectorySeparatorChar).Length + 1).Replace(Path.DirectorySeparatorChar, "/"c)
				archive.CreateEntryFromFile(packedFile, entryName)
			Next
		End Using
	End Sub

	''' <summary>
	''' Opens the package macroZipFile into a new temporary folder under tempDirectory (deleted on
	''' Dispose), as CreateFromMacroContainer does with the package read from a macro container.
	''' </summary>
	Public Shared Function CreateFromMacroZipFile(macroName As String, macroID As String, macroZipFile As String, tempDirectory As String, currentUserApiProxyVersion As Integer) As QdvMacro
		Dim macro As New QdvMacro(currentUserApiProxyVersion)
		Try
			macro._MacroName = macroName
			macro._MacroId = macroID
			macro._MacroTmpFolder = Path.Combine(tempDirectory, "QDV_macro_" & Guid.NewGuid().ToString("N"))
			Directory.CreateDirectory(macro.MacroTmpFolder)
			If Not File.Exists(macroZipFile) Then Throw New ArgumentException(String.Format("The macro package {0} doesn't exist.", macroZipFile), "macroZipFile")
			System.IO.Compression.ZipFile.ExtractToDirectory(macroZipFile, macro._MacroTmpFolder)
			macro.InitializeFromTmpFolder()
		Catch ex As Exception
			macro.Dispose()
			Throw ex
		End Try
		Return macro
	End Function

	''' <summary>
	''' Copies the first file of the package macroZipFile matching filePattern (for example "*.dll")
	''' to targetFile, through a temporary folder under tempDirectory. Nothing is written when the
	''' package holds no such file, or when targetFile exists and overwrite is False.
	''' </summary>
	Public Shared Sub ExtractFilesFromMacroZip(macroZipFile As String, targetFile As String, tempDirectory As String, filePattern As String, overwrite As Boolean)
		If File.Exists(targetFile) AndAlso Not overwrite Then Return
		Dim tmpFolder As String = Path.Combine(tempDirectory, "QDV_macro_" & Guid.NewGuid().ToString("N"))
		Directory.CreateDirectory(tmpFolder)
		Try
			System.IO.Compression.ZipFile.ExtractToDirectory(macroZipFile, tmpFolder)
			Dim found As String = Directory.GetFiles(tmpFolder, filePattern, SearchOption.AllDirectories).FirstOrDefault()
			If found IsNot Nothing Then Utils.CopyFile(found, targetFile)
		Finally
			Try
				Directory.Delete(tmpFolder, True)
			Catch ex As Exception
			End Try
		End Try
	End Sub

	Private Sub SetPasswordHashToPropertiesFile(propsFile As String, passwordHash As String)
		If String.IsNullOrEmpty(propsFile) OrElse Not File.Exists(propsFile) Then Return
		Try
			Dim xmlDoc As New XmlDocument
			xmlDoc.Load(propsFile)
			Dim macroData As XmlNode = xmlDoc.SelectSingleNode("/NewDataSet/MacroData[StartupClass='Startup']")
			If macroData Is Nothing Then Return
			Dim xmlNode As XmlNode = macroData.SelectSingleNode("MacroPasswordHash")
			If xmlNode Is Nothing Then
				xmlNode = xmlDoc.CreateElement("MacroPasswordHash")
				macroData.AppendChild(xmlNode)
			End If
			xmlNode.InnerText = passwordHash
			xmlDoc.Save(propsFile)
		Catch ex As Exception
		End Try
	End Sub

End Class
