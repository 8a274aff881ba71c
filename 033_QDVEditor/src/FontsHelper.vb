' Chooses fonts for Windows Forms controls: the monospace face is Consolas when the OS version is
' 5.1 or later and that family is installed, otherwise Courier New. The system menu font is
' applied only when it is Segoe UI. The OS check runs once in the shared constructor, and
' installed-family lookups are cached per name.
Imports System.Drawing
Imports System.Windows.Forms

Friend Class FontsHelper

    Private Shared ReadOnly _isWindowsXPOrHigher As Boolean

    Private Sub New()
    End Sub

    Shared Sub New()
        Dim ver = System.Environment.OSVersion.Version
        Dim major = ver.Major
        Dim minor = ver.Minor
        ' For example, version 5.0 gives False, 5.1 gives True, 6.x gives True and 4.x gives
        ' False.
        _isWindowsXPOrHigher = If(major = 5, minor >= 1, major > 5)
    End Sub

    Public Shared Sub SetModernFont(ByVal control As Control)
        If SystemFonts.MenuFont.FontFamily.Name = "Segoe UI" Then
            control.Font = SystemFonts.MenuFont
        End If
    End Sub

    Public Shared Sub SetMonospaceFont(ByVal control As Control)
        Dim newFont = GetMonospaceFont(control.Font.Size)
        If Not newFont Is Nothing Then control.Font = newFont
    End Sub

    Public Shared ReadOnly Property MonospaceFontName As String
        Get
            Return If(_isWindowsXPOrHigher AndAlso FontIsAvailable("Consolas"), "Consolas", "Courier New")
        End Get
    End Property

    Public Shared Function GetMonospaceFont(ByVal size As Single) As Font
        Return GetMonospaceFont(size, FontStyle.Regular)
    End Function

    Public Shared Function GetMonospaceFont(ByVal size As Single, ByVal style As FontStyle) As Font
        Return New Font(MonospaceFontName, size, style)
    End Function

    ''' <summary>
    ''' Filled on demand by FontIsAvailable, and each name's first result is kept for the life of
    ''' the process, so a font installed later is not picked up.
    ''' </summary>
    Private Shared ReadOnly _fontAvailabilityCache As New Dictionary(Of String, Boolean)(2)

    Private Shared Function FontIsAvailable(ByVal fontName As String) As Boolean
        Dim result As Boolean
        If Not _fontAvailabilityCache.TryGetValue(fontName, result) Then
            result = False
            For Each family In FontFamily.Families
                If family.Name = fontName Then
                    result = True
                    Exit For
                End If
            Next
            _fontAvailabilityCache(fontName) = result
        End If
        Return result
    End Function

    Public Shared Sub AlterControlFontStyle(ByVal control As Control, ByVal newStyle As FontStyle)
        ' Keeps the family and size of the current font and changes only its style.
        control.Font = New Font(control.Font, newStyle)
    End Sub

End Class
