Imports System
Imports Ixdaza.DynamicCompilation.TypeLibInfo
Imports LorsaTro.Common.Utils
Imports System.ComponentModel
Imports System.Reflection.Emit
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.CodeDom.Compiler

''' <summary>
''' Owns a private copy of the exported macro folder. Dispose deletes that copy and everything
''' generated in it.
''' </summary>
Public Class ComInteropProcessor : Implements IDisposable

    Private interopAssembliesGenerated As Boolean = False

    'La chaine à ajouter aux noms de fichiers temporaires
    Private _FilenamesPrefix As String = ""

    Private ReadOnly Property FilenamesPrefix As String
        Get
            Return _FilenamesPrefix
        End Get
    End Property

    'Les erreurs détectées lors de la compilation ou de la génération de types LIB COM
    Private _CompilerErrors As New CompilerErrorCollection

    Public Property CompilerErrors As CompilerErrorCollection
        Get
            Return _CompilerErrors
        End Get
        Set(value As CompilerErrorCollection)
            _CompilerErrors = value
        End Set
    End Property

    'L'Id du macro à enregistrer
    Private _MacroId As String

    Public ReadOnly Property MacroId As String
        Get
            Return _MacroId
        End Get
    End Property

    'Le dossier temporaire écrit par l'USF
    Private _MacroTmpFolder As String

    Public ReadOnly Property MacroTmpFolder As String
        Get
            Return _MacroTmpFolder
        End Get
    End Property

    'La liste des références COM à ajouter au projet de la macro
    Private _ComReferences As IList(Of String) = New List(Of String)

    Public ReadOnly Property ComReferences As IEnumerable(Of String)
        Get
            Return _ComReferences
        End Get
    End Property

    Private _ResolvedInteropAssemblies As IList(Of InteropAssemblyInfo) = New List(Of InteropAssemblyInfo)

    ''' <summary>
    ''' Reading this property runs GenerateInteropAssemblies. Until a run succeeds, each read
    ''' retries it and appends errors again.
    ''' </summary>
    Public ReadOnly Property ResolvedInteropAssemblies As IEnumerable(Of InteropAssemblyInfo)
        Get
            GenerateInteropAssemblies()

            Return _ResolvedInteropAssemblies
        End Get
    End Property

    'Le fichier de projet de macro généré par le DynamicMacroCompiler (si le langage est VB ou C#)
    Private _VsProjectFile As String

    Public ReadOnly Property VsProjectFile As String
        Get
            Return _VsProjectFile
        End Get
    End Property

    'Le fichier de properties généré par l'USF
    Private _PropertiesFile As String

    Public ReadOnly Property PropertiesFile As String
        Get
            Return _PropertiesFile
        End Get
    End Property

    'Cosntructeur par défaut désactivé
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns Nothing, without creating any folder, when the source folder is missing. On any
    ''' later failure, the partial copy is deleted before the exception is rethrown.
    ''' </summary>
    Public Shared Function CreateForMacro(ByVal ixdazaTempDirectory As String,
                                          ByVal macroID As String,
                                          ByVal srcMacroTmpFolder As String) As ComInteropProcessor

        Dim result As New ComInteropProcessor

        Try
            result._MacroId = macroID

            ' This prefix is replaced in InitializeTmpFolder whenever a properties file is
            ' found.
            result._FilenamesPrefix = macroID & "."

            If srcMacroTmpFolder Is Nothing OrElse Not IO.Directory.Exists(srcMacroTmpFolder) Then
                Return Nothing
            End If


            'Le srcMacroTmpFolder est un dossier temporaire écrit par l'USF pour exporter la macro.
            'On va le copier dans le dossier temp du macro manager pour y effectuer les opérations
            result._MacroTmpFolder = ixdazaTempDirectory

            ' The "N" format gives 32 hex digits with no hyphens, so each call works in its
            ' own folder.
            result._MacroTmpFolder = IO.Path.Combine(result.MacroTmpFolder, "IXDAZA_macro_ComInterop_" & System.Guid.NewGuid.ToString("N"))

            IO.Directory.CreateDirectory(result.MacroTmpFolder)

            'Copie des fichiers
            CopyDirectory(srcMacroTmpFolder, result._MacroTmpFolder)

            result.InitializeTmpFolder()

        Catch ex As Exception
            result.Dispose()
            Throw ex
        End Try

        Return result
    End Function

    Public Function GenerateInteropAssemblies() As Boolean
        ' Only a successful run is cached. After a failed run, the next call tries every
        ' reference again.
        If Me.interopAssembliesGenerated Then Return True

        Dim success = True

        ' Only errors added from here on count against this run.
        Dim currentErrorCount = CompilerErrors.Count

        Try
            ' Cleared so that a retry does not list an assembly twice.
            Me._ResolvedInteropAssemblies.Clear()

            For Each typeLibKey In Me.ComReferences

                Dim info = GetInteropAssembly(typeLibKey)

                If info IsNot Nothing Then
                    Me._ResolvedInteropAssemblies.Add(info)
                Else
                    ' GetInteropAssembly has already added an IAP-002 error before returning
                    ' Nothing, so one bad reference produces two errors.
                    success = False

                    Dim err As New CompilerError

                    err.Column = 0
                    err.Line = 0
                    err.ErrorNumber = "IAP-001"
                    err.IsWarning = False
                    err.FileName = ""
                    err.ErrorText = String.Format("Error processing COM reference: {0}. The type library is probably not registered (with regsvr32).", typeLibKey)

                    CompilerErrors.Add(err)

                End If

            Next
        Catch ex As Exception
            success = False

            Dim err As New CompilerError

            err.Column = 0
            err.Line = 0
            err.ErrorNumber = "IAP-000"
            err.IsWarning = False
            err.FileName = ""
            err.ErrorText = String.Format("Error processing COM references: {0}", ex.ToString)

            CompilerErrors.Add(err)

        End Try

        ' Also fails the run when an error was recorded without a Nothing result.
        If CompilerErrors.Count > currentErrorCount Then success = False

        'Now, ComReferenceResolvedFiles contains the interop assembly file path
        If success Then
            Me.interopAssembliesGenerated = True
        End If
        Return success
    End Function

    ''' <summary>
    ''' Locates the properties file and takes the file prefix from its name. Then it strips that
    ''' prefix and any ";" suffix from every file in every subfolder, and finally locates the
    ''' project file.
    ''' </summary>
    Private Sub InitializeTmpFolder()
        'Trouver le fichier de properties généré par l'export de USF
        Dim fichiers() As String = IO.Directory.GetFiles(Me.MacroTmpFolder, "*.properties.xml", IO.SearchOption.TopDirectoryOnly)

        ' Only the first match is used. GetFiles does not promise any order.
        If fichiers.Length > 0 Then
            'Il devrait y avoir un seul fichier de properties
            _PropertiesFile = fichiers(0)

            'Récupérer le préfixe des noms de fichiers d'export à partir du nom du fichier de properties
            Me._FilenamesPrefix = IO.Path.GetFileNameWithoutExtension(fichiers(0))
            ' The second call removes ".properties". For example, "M42.properties.xml" gives
            ' the prefix "M42.".
            Me._FilenamesPrefix = IO.Path.GetFileNameWithoutExtension(Me._FilenamesPrefix)
            Me._FilenamesPrefix &= "."
        Else
            _PropertiesFile = Nothing
        End If

        'Charger la liste des références COM à partir de ce fichier
        Me._ComReferences = Me.GetComReferencesFromPropertiesFile(Me.PropertiesFile)

        'Supprimer le préfixe ajouté à tous les fichiers exportés pour permettre de les rechercher
        'On enlève le préfixe seulement pour les fichiers d'export MAIS PAS les fichiers de code temporaires générés
        'C'est pour cette raisons que ces fichiers doivent ÊTRE dans des sous-dossiers
        fichiers = IO.Directory.GetFiles(Me.MacroTmpFolder, "*", IO.SearchOption.AllDirectories)
        For Each f In fichiers
            'Faire un MOVE vers le nom de fichier enlevé du préfixe
            Dim target = GetRealFileNameWithPath(f)
            If Not String.Equals(f, target, StringComparison.OrdinalIgnoreCase) Then
                If IO.File.Exists(target) Then
                    IO.File.Delete(f)
                Else
                    IO.File.Move(f, target)
                End If
            End If
        Next

        If _PropertiesFile IsNot Nothing Then
            _PropertiesFile = GetRealFileNameWithPath(_PropertiesFile)
        End If

        _VsProjectFile = Nothing
        ' A .vbproj is preferred. A .csproj is searched for only when none exists.
        fichiers = IO.Directory.GetFiles(Me.MacroTmpFolder, "*.vbproj", IO.SearchOption.AllDirectories)
        If fichiers.Length = 0 Then
            fichiers = IO.Directory.GetFiles(Me.MacroTmpFolder, "*.csproj", IO.SearchOption.AllDirectories)
        End If

        If fichiers.Length > 0 Then
            _VsProjectFile = fichiers(0)
        End If
    End Sub

    Private Function GetComReferencesFromPropertiesFile(ByVal propsFile As String) As List(Of String)

        Dim result As New List(Of String)

        ' Without a properties file, the macro has no COM references.
        If String.IsNullOrEmpty(propsFile) Then Return result

        ' Any load or parse error is swallowed, giving an empty or partial list.
        Try
            Dim propsDoc As New XmlDocument
            propsDoc.Load(propsFile)

            ' Rows whose StartupClass is the marker '<COM_REFERENCE>' carry the type library
            ' key in _MacroName.
            Dim comRefsNodes = propsDoc.SelectNodes("/NewDataSet/MacroData[StartupClass='<COM_REFERENCE>']/_MacroName")

            For Each comRefXmlNode As XmlNode In comRefsNodes
                Dim typelib As String = comRefXmlNode.InnerText

                ' Duplicates are dropped and first-seen order is kept.
                If Not result.Contains(typelib) Then
                    result.Add(typelib)
                End If
            Next

        Catch ex As Exception
        End Try

        Return result
    End Function

    Private Function GetInteropAssembly(ByVal typeLibUniqueKey As String) As InteropAssemblyInfo
        Dim result As InteropAssemblyInfo = Nothing

        Try
            Dim typeLibData = TypeLibInfo.CreateInfo(typeLibUniqueKey)

            If typeLibData Is Nothing Then
                Throw New InvalidOperationException
            End If

            ' An existing primary interop assembly is used as is. Otherwise one is generated
            ' in the temp folder.
            Dim interopAssemblyFilePath = typeLibData.GetPrimaryInteropAssemblyFile()

            If interopAssemblyFilePath Is Nothing Then
                interopAssemblyFilePath = GenerateInteropAssemblyFileName(typeLibData)

                'Create the interop assembly
                Dim interopAssemblyName As String = typeLibData.Name

                Dim tlc As New TypeLibConverter()
                ' ConversionEventHandler ignores importer events and returns Nothing for every
                ' referenced type library.
                Dim ab As AssemblyBuilder = tlc.ConvertTypeLibToAssembly(typeLibData.GetTypeLib, interopAssemblyFilePath, TypeLibImporterFlags.None, New ConversionEventHandler, Nothing, Nothing, interopAssemblyName, Nothing)

                Dim prevDir = Environment.CurrentDirectory
                ' Save takes a bare file name, so the process-wide current directory points at
                ' the target folder during the write and is set back afterwards.
                Environment.CurrentDirectory = IO.Path.GetDirectoryName(interopAssemblyFilePath)

                ab.Save(IO.Path.GetFileName(interopAssemblyFilePath))

                Environment.CurrentDirectory = prevDir
            End If

            result = New InteropAssemblyInfo With {.TypeLib = typeLibData, .InteropAssemblyFile = interopAssemblyFilePath}

        Catch ex As Exception
            result = Nothing

            Dim err As New CompilerError

            err.Column = 0
            err.Line = 0
            err.ErrorNumber = "IAP-002"
            err.IsWarning = False
            err.FileName = Nothing

            Dim errorMessage As String = ex.Message

            err.ErrorText = String.Format("Couldn't resolve the interop assembly for COM reference: {0}. The type library is probably not registered (with regsvr32). {1}", typeLibUniqueKey, errorMessage)

            CompilerErrors.Add(err)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Example: Name "MyLib", version 2.1, LCID 0 gives "Interop.MyLib.2_1_0.dll". Because it
    ''' lives in the temp folder, the file is deleted on Dispose.
    ''' </summary>
    Private Function GenerateInteropAssemblyFileName(ByVal typeLib As TypeLibInfo) As String
        'Generate a file name with the convention:
        'Interop.<typelibName>.<typelibversionMajor>_<typelibversionMinor>_<typelibLCID>.dll
        Dim assemblyFileName = String.Format("Interop.{0}.{1}_{2}_{3}.dll", typeLib.Name, typeLib.VersionMajor, typeLib.VersionMinor, typeLib.Lcid)

        'The filename will NOT have the macro prefix !

        Return IO.Path.Combine(MacroTmpFolder, assemblyFileName)
    End Function

    ''' <summary>
    ''' Example with prefix "M42.": "M42.Module1.vb;2" gives "Module1.vb". A name starting with
    ''' ";" is not cut.
    ''' </summary>
    Private Function GetRealFileName(ByVal filepath As String) As String
        'Remove the common prefix if exists
        Dim realFileName = RemoveFilePrefix(IO.Path.GetFileName(filepath))

        'If the file has been added multiple times remove the separator
        Dim firstSepIdx = realFileName.IndexOf(";"c)
        If firstSepIdx > 0 Then
            realFileName = realFileName.Substring(0, firstSepIdx)
        End If

        Return realFileName
    End Function

    Private Function GetRealFileNameWithPath(ByVal filepath As String) As String
        Return IO.Path.Combine(IO.Path.GetDirectoryName(filepath), GetRealFileName(filepath))
    End Function

    'Remove the common prefix for the file given the full filepath
    Private Function RemoveFilePrefix(ByVal filepath As String) As String
        'Check if the file starts with the prefix
        Dim dirName = IO.Path.GetDirectoryName(filepath)
        Dim filename = IO.Path.GetFileName(filepath)

        ' Only a leading prefix is removed. A name without it is returned unchanged.
        If filename.StartsWith(Me.FilenamesPrefix) Then filename = filename.Substring(Me.FilenamesPrefix.Length)

        Return IO.Path.Combine(dirName, filename)
    End Function

    ''' <summary>
    ''' File.Copy does not overwrite, so an existing file at the destination makes it throw. The
    ''' destination folder here is always freshly created.
    ''' </summary>
    Private Shared Sub CopyDirectory(ByVal sourcePath As String, ByVal destPath As String)
        If Not IO.Directory.Exists(destPath) Then
            IO.Directory.CreateDirectory(destPath)
        End If

        'Copy all the files
        Dim files As String() = IO.Directory.GetFiles(sourcePath)

        For Each file As String In files
            Dim name As String = IO.Path.GetFileName(file)
            Dim dest As String = IO.Path.Combine(destPath, name)
            IO.File.Copy(file, dest)
        Next

        'Copy all the sub-directories by recursively calling this same routine
        Dim folders As String() = IO.Directory.GetDirectories(sourcePath)

        For Each folder As String In folders
            Dim name As String = IO.Path.GetFileName(folder)
            Dim dest As String = IO.Path.Combine(destPath, name)
            CopyDirectory(folder, dest)
        Next
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' Pour détecter les appels redondants

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The folder is deleted at most once. Later calls do nothing, even when it did not
        ' exist.
        If Not Me.disposedValue Then
            If _MacroTmpFolder IsNot Nothing AndAlso IO.Directory.Exists(Me._MacroTmpFolder) Then
                IO.Directory.Delete(Me.MacroTmpFolder, True)
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Ce code a été ajouté par Visual Basic pour implémenter de façon appropriée le modèle Pour supprimer.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ne modifiez pas ce code. Placez le code de nettoyage dans Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

''' <summary>
''' Permet de créer un InteropAssembly sans afficher la "Conversion Window"
''' </summary>
Public Class ConversionEventHandler : Implements ITypeLibImporterNotifySink

    Public Sub ReportEvent(eventKind As ImporterEventKind, eventCode As Integer, eventMsg As String) Implements ITypeLibImporterNotifySink.ReportEvent
        'Do nothing
    End Sub

    Public Function ResolveRef(typeLib As Object) As System.Reflection.Assembly Implements ITypeLibImporterNotifySink.ResolveRef
        Return Nothing
    End Function
End Class

''' <summary>
''' Pairs a type library with the interop assembly path used for it, which is either its primary
''' interop assembly or one generated in the temp folder.
''' </summary>
Public Class InteropAssemblyInfo
    Public Sub New()
        InteropAssemblyFile = Nothing
    End Sub

    Public Property TypeLib As TypeLibInfo
    Public Property InteropAssemblyFile As String

End Class
