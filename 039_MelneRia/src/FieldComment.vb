''' <summary>
''' Flags kept inside the comment of a field. The comment stays readable text: a flag is a marker at
''' its end, and the rest of the comment is left as the user typed it.
''' </summary>
Public Class FieldComment

    ''' <summary>
    ''' Marks a WBS field that the converter shows without being asked.
    ''' </summary>
    Private Const ShowByDefaultInConverterMarker As String = "[ShowByDefaultInConverter]"

    Public Shared Function GetShowByDefaultInConverterFlag(comment As String) As Boolean
        If String.IsNullOrEmpty(comment) Then Return False
        Return comment.Contains(ShowByDefaultInConverterMarker)
    End Function

    ''' <summary>
    ''' Returns the comment with the marker added (flag True) or removed (flag False); setting the
    ''' flag twice adds one marker.
    ''' </summary>
    Public Shared Function SetShowByDefaultInConverterFlag(comment As String, flag As Boolean) As String
        Dim text As String = If(comment, "").Replace(ShowByDefaultInConverterMarker, "").TrimEnd()
        If flag Then
            Return If(text = "", ShowByDefaultInConverterMarker, text & " " & ShowByDefaultInConverterMarker)
        End If
        Return text
    End Function

End Class
