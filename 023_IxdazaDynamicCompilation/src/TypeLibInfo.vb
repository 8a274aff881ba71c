' Describes a COM type library registered under HKEY_CLASSES_ROOT\TypeLib\{guid}\major.minor\lcid,
' with the version and LCID subkey names in hexadecimal. CreateInfo walks these keys, reads the
' win32/win64 file paths and the version key's description, and loads the library file to get its
' real name. GetAllRegisteredTypeLibs enumerates every guid/version/LCID combination and builds
' each entry through that same CreateInfo. UniqueKey and CreateInfo(String) turn an instance into
' text and back. GetPrimaryInteropAssembly asks TypeLibConverter for the registered interop
' assembly and loads it. Most registry and loading errors are caught and surface as Nothing
' results.
Imports System
Imports System.Reflection
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports Microsoft.Win32
Imports Assembly = System.Reflection.Assembly

''' <summary>
''' Information about registered typelib
''' </summary>
Public Class TypeLibInfo

    Public Property Guid As Guid
    Public Property VersionMajor As Integer
    Public Property VersionMinor As Integer
    ''' <summary>
    ''' 0 is the language-neutral locale, used unless a caller sets another.
    ''' </summary>
    Public Property Lcid As Integer = 0

    Dim _DisplayName As String = Nothing
    ''' <summary>
    ''' Human friendly display name
    ''' </summary>
    Public Property DisplayName As String
        Get
            ' Falls back to Name and stores it, so a Name set after the first read no longer
            ' changes the display name.
            If _DisplayName Is Nothing Then _DisplayName = Name
            If _DisplayName Is Nothing Then Return _DisplayName
            ' Versions are printed in decimal, e.g. "Foo Library  (v 2.10)" for registry key
            ' "2.a".
            Return $"{_DisplayName}  (v {VersionMajor}.{VersionMinor})"
        End Get
        Set(value As String)
            _DisplayName = value
        End Set
    End Property

    ''' <summary>
    ''' Name of the type library, usually begins with a pound (#) symbol
    ''' </summary>
    Public Property Name As String = Nothing
    ''' <summary>
    ''' Win32 file path if present
    ''' </summary>
    Public Property Win32File As String = Nothing
    ''' <summary>
    ''' Win64 file path if present
    ''' </summary>
    Public Property Win64File As String = Nothing

    ''' <summary>
    ''' To full quote: A unique string representing the type library.
    ''' </summary>
    Public ReadOnly Property UniqueKey As String
        Get
            ' Example: "{…guid…};2;10;0", all lower case. The numbers are decimal so that
            ' CreateInfo(String) can parse them back.
            Return $"{Guid.ToString("B")};{VersionMajor};{VersionMinor};{Lcid}".ToLower()
        End Get
    End Property

    ''' <summary>
    ''' Creates a new instance of TypeLibInfo
    ''' </summary>
    Public Shared Function CreateInfo(guid As Guid, versionMajor As Integer, versionMinor As Integer, lcid As Integer) As TypeLibInfo
        Dim info As TypeLibInfo = Nothing
        Try
            ' Each step returns Nothing when its key is absent, so info is created only when the
            ' exact guid, version and LCID are all registered.
            Using libKey As RegistryKey = Registry.ClassesRoot.OpenSubKey("TypeLib\" & guid.ToString("B"))
            If libKey IsNot Nothing Then
                Using versionRegKey As RegistryKey = GetVersionRegSubKey(libKey, versionMajor, versionMinor)
                If versionRegKey IsNot Nothing Then
                    Using lcidRegKey As RegistryKey = GetLcidRegSubKey(versionRegKey, lcid)
                    If lcidRegKey IsNot Nothing Then
                        info = New TypeLibInfo()
                        ' The file path is the default ("") value of the win32 or win64 key under
                        ' the LCID key.
                        Using libFileKey As RegistryKey = lcidRegKey.OpenSubKey("win32")
                            If libFileKey IsNot Nothing Then info.Win32File = libFileKey.GetValue("")
                        End Using
                        Using libFileKey As RegistryKey = lcidRegKey.OpenSubKey("win64")
                            If libFileKey IsNot Nothing Then info.Win64File = libFileKey.GetValue("")
                        End Using
                        info.Guid = guid
                        info.VersionMajor = versionMajor
                        info.VersionMinor = versionMinor
                        info.Lcid = lcid
                        ' The version key's default value holds the library's description.
                        info.DisplayName = versionRegKey.GetValue("")
                        ' Walks the registry again to locate the file, then loads it. A load
                        ' failure just leaves Name unset.
                        Dim typeLib As ITypeLib = GetTypeLib(guid, versionMajor, versionMinor, lcid)
                        If typeLib IsNot Nothing Then
                            info.Name = Marshal.GetTypeLibName(typeLib)
                        End If
                        ' This goes through the DisplayName getter, so the fallback name includes
                        ' the "(v x.y)" suffix. It stays Nothing if the registry gave no
                        ' description either.
                        If info.Name Is Nothing Then info.Name = info.DisplayName ' Back up: use the display name
                    End If
                    End Using
                End If
                End Using
            End If
            End Using
        Catch ex As Exception
        End Try
        Return info
    End Function

    ' Get the registry key of the requested version of a typelib
    Private Shared Function GetVersionRegSubKey(parentRegKey As RegistryKey, versionMajor As Integer, versionMinor As Integer) As RegistryKey
        Dim subKeyNames As String() = parentRegKey.GetSubKeyNames()
        For Each subKeyName In subKeyNames
            Try
                Dim regVersionMajor As Integer, regVersionMinor As Integer
                Dim parts As String() = subKeyName.Split("."c)
                ' Subkey names are hex, so "a.1" matches version 10.1. A name without a dot throws
                ' on parts(1) and is skipped by the Catch. And, not AndAlso, means both parts are
                ' always parsed.
                If (Int32.TryParse(parts(0), Globalization.NumberStyles.HexNumber, Nothing, regVersionMajor) And Int32.TryParse(parts(1), Globalization.NumberStyles.HexNumber, Nothing, regVersionMinor)) Then
                    If versionMajor = regVersionMajor Then
                        If versionMinor = regVersionMinor Then
                            Return parentRegKey.OpenSubKey(subKeyName)
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        Next
        Return Nothing
    End Function

    ' Get the registry key of the LCID of a typelib
    Private Shared Function GetLcidRegSubKey(parentRegKey As RegistryKey, lcid As Integer) As RegistryKey
        Dim subKeyNames As String() = parentRegKey.GetSubKeyNames()
        For Each subKeyName In subKeyNames
            Dim regLcid As Integer
            ' "409" parses to 1033. Sibling subkeys such as FLAGS or HELPDIR are not hex, so they
            ' fail the parse and are ignored.
            If Int32.TryParse(subKeyName, Globalization.NumberStyles.HexNumber, Nothing, regLcid) Then
                If lcid = regLcid Then
                    Return parentRegKey.OpenSubKey(subKeyName)
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Creates a new instance of TypeLibInfo
    ''' </summary>
    Public Shared Function CreateInfo(uniqueKey As String) As TypeLibInfo
        Dim info As TypeLibInfo = Nothing
        ' Expects the UniqueKey layout. A missing part or a bad guid throws and is caught, giving
        ' Nothing, while an unparsable number silently becomes 0.
        Dim parts As String() = uniqueKey.Split(";"c)
        Try
            Dim guid As New Guid(parts(0))
            Dim majorVer As Integer, minorVer As Integer, lcid As Integer
            Int32.TryParse(parts(1), majorVer)
            Int32.TryParse(parts(2), minorVer)
            Int32.TryParse(parts(3), lcid)
            info = CreateInfo(guid, majorVer, minorVer, lcid)
        Catch ex As Exception
        End Try
        Return info
    End Function

    ''' <summary>
    ''' Enumerates all registered type libs
    ''' </summary>
    Public Shared Function GetAllRegisteredTypeLibs() As IList(Of TypeLibInfo)
        Dim libs As New List(Of TypeLibInfo)()
        Dim guidSubKeyName As String
        Using libKey As RegistryKey = Registry.ClassesRoot.OpenSubKey("TypeLib")
        ' Subkey names that are not guids make the Guid constructor throw, and that subkey is
        ' skipped.
        For Each guidSubKeyName In libKey.GetSubKeyNames()
            Try
                Dim guid As New Guid(guidSubKeyName)
                Using guidKey As RegistryKey = libKey.OpenSubKey(guidSubKeyName)
                    libs.AddRange(GetRegisteredTypeLibsWithGuid(guid, guidKey))
                End Using
            Catch ex As Exception
            End Try
        Next
        End Using
        Return libs
    End Function

    ' the given typelib guid registry key ([HKEY_CLASSES_ROOT\TypeLib\{guid}]), enumerates its versions and locale ids
    Private Shared Function GetRegisteredTypeLibsWithGuid(guid As Guid, typeLibGuidRegKey As RegistryKey) As IList(Of TypeLibInfo)
        Dim libInfos As New List(Of TypeLibInfo)()
        For Each subKeyName In typeLibGuidRegKey.GetSubKeyNames()
            Try
                ' Enumerate versions
                Dim versionMajor As Integer, versionMinor As Integer
                Dim parts As String() = subKeyName.Split("."c)
                ' A single version key contributes one entry per hex LCID subkey beneath it, each
                ' built through the full CreateInfo lookup.
                If (Int32.TryParse(parts(0), Globalization.NumberStyles.HexNumber, Nothing, versionMajor) And Int32.TryParse(parts(1), Globalization.NumberStyles.HexNumber, Nothing, versionMinor)) Then
                    Using versionKey As RegistryKey = typeLibGuidRegKey.OpenSubKey(subKeyName)
                    For Each locale In versionKey.GetSubKeyNames()
                        ' Enumerate all LCID subkeys
                        Dim lcid As Integer
                        If Int32.TryParse(locale, Globalization.NumberStyles.HexNumber, Nothing, lcid) Then libInfos.Add(CreateInfo(guid, versionMajor, versionMinor, lcid))
                    Next
                    End Using
                End If
            Catch ex As Exception
            End Try
        Next
        Return libInfos
    End Function


    Public Function GetPrimaryInteropAssemblyFile() As String
        Dim result As String = Nothing
        Dim pia As Assembly = GetPrimaryInteropAssembly()
        If pia IsNot Nothing Then
            ' Only an existing file path is returned. Otherwise the result is Nothing, even when
            ' the assembly itself loaded.
            If File.Exists(pia.Location) Then
                result = pia.Location
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Gets the registered primary interop assembly
    ''' </summary>
    Public Function GetPrimaryInteropAssembly() As Assembly
        Dim result As Assembly = Nothing
        Dim converter As New TypeLibConverter()
        Dim asmName As String = Nothing
        Dim asmCodeBase As String = Nothing
        ' Returns True only when an interop assembly is registered for this exact guid, version
        ' and LCID. It supplies the assembly name and, when present, its code base.
        If converter.GetPrimaryInteropAssembly(Guid, VersionMajor, VersionMinor, Lcid, asmName, asmCodeBase) Then
            Try
                ' Having a name but no code base is treated as a GAC assembly and loaded by name.
                ' The code base derived afterwards is not used further.
                If asmName IsNot Nothing AndAlso asmCodeBase Is Nothing Then
                    ' GAC'ed assembly
                    Try
                        result = Assembly.Load(asmName)
                        asmCodeBase = GetLocalPath(result.EscapedCodeBase) ' This method can fail
                    Catch ex As Exception
                    End Try
                ElseIf asmCodeBase IsNot Nothing Then
                    ' The registered code base is a URI, converted to a local path before
                    ' LoadFrom.
                    asmCodeBase = GetLocalPath(asmCodeBase)
                    result = Assembly.LoadFrom(asmCodeBase)
                End If
            Catch ex As Exception
            End Try
        End If
        Return result
    End Function

    Private Function GetLocalPath(fileName As String) As String
        Dim uri As New Uri(fileName)
        ' LocalPath leaves out anything after "#", so appending the fragment keeps a "#" inside a
        ' file path.
        Return uri.LocalPath & uri.Fragment
    End Function

    Public Function GetTypeLib() As ITypeLib
        Return GetTypeLib(Guid, VersionMajor, VersionMinor, Lcid)
    End Function

    ''' <summary>
    ''' With PreserveSig False, a failing HRESULT is raised as an exception, which GetTypeLib(file)
    ''' catches.
    ''' </summary>
    <DllImport("oleaut32.dll", CharSet:=CharSet.Unicode, PreserveSig:=False)>
    Private Shared Sub LoadTypeLibEx(strTypeLibName As String, regKind As RegKind, <MarshalAs(UnmanagedType.Interface)> ByRef typeLib As Object)
    End Sub

    ' Imports a type library by the given file path
    Private Shared Function GetTypeLib(file As String) As ITypeLib
        Dim typeLibAsObj As Object = Nothing
        Try
            ' RegKind_None loads the library without writing anything to the registry.
            LoadTypeLibEx(file, RegKind.RegKind_None, typeLibAsObj)
        Catch ex As Exception
        End Try
        Return TryCast(typeLibAsObj, ITypeLib)
    End Function

    ' Gets the type library of the given
    Private Shared Function GetTypeLib(guid As Guid, versionMajor As Integer, versionMinor As Integer, lcid As Integer) As ITypeLib
        Dim typeLib As ITypeLib = Nothing
        Try
            Dim win32File As String = Nothing
            Dim win64File As String = Nothing
            Using libKey As RegistryKey = Registry.ClassesRoot.OpenSubKey("TypeLib\" & guid.ToString("B"))
            If libKey IsNot Nothing Then
                Using versionRegKey As RegistryKey = GetVersionRegSubKey(libKey, versionMajor, versionMinor)
                If versionRegKey IsNot Nothing Then
                    Using lcidRegKey As RegistryKey = GetLcidRegSubKey(versionRegKey, lcid)
                    If lcidRegKey IsNot Nothing Then
                        Using libFileKey As RegistryKey = lcidRegKey.OpenSubKey("win32")
                            If libFileKey IsNot Nothing Then win32File = libFileKey.GetValue("")
                        End Using
                        Using libFileKey As RegistryKey = lcidRegKey.OpenSubKey("win64")
                            If libFileKey IsNot Nothing Then win64File = libFileKey.GetValue("")
                        End Using
                    End If
                    End Using
                End If
                End Using
            End If
            End Using
            ' The 32-bit file is preferred. The 64-bit one is used only when no win32 entry
            ' exists.
            Dim file As String = win32File
            If file Is Nothing Then file = win64File
            If file IsNot Nothing Then typeLib = GetTypeLib(file)
        Catch ex As Exception
        End Try
        Return typeLib
    End Function

    Public Overrides Function ToString() As String
        Dim name As String = DisplayName
        ' ToString never returns null or empty, so the item stays visible in lists.
        If String.IsNullOrEmpty(name) Then name = "N/A"
        Return name
    End Function

    ''' <summary>
    ''' The values mirror oleaut32's REGKIND, which is passed straight to LoadTypeLibEx.
    ''' </summary>
    Private Enum RegKind As Integer
        RegKind_Default = 0
        RegKind_Register = 1
        RegKind_None = 2
    End Enum

End Class
