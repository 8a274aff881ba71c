''' <summary>
''' Makes names usable as file names.
''' </summary>
Public NotInheritable Class PathSanitizer

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Replaces every character not allowed in a file name (and the path separators) by
    ''' replacementChar; trailing spaces and dots, which Windows drops, are replaced too.
    ''' </summary>
    Public Shared Function SanitizeFilename(fileName As String, replacementChar As Char) As String
        Dim result As String = CommonUtility.RemoveInvalidFileNameChars(fileName, replacementChar.ToString())
        Dim trimmed As String = result.TrimEnd(" "c, "."c)
        Return trimmed & New String(replacementChar, result.Length - trimmed.Length)
    End Function
End Class
