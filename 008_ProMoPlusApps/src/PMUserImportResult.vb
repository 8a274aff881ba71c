''' <summary>
''' Pairs a user ID with its import outcome; ToString renders both as "User &lt;id&gt; -
''' &lt;result&gt;".
''' </summary>
Public Class PMUserImportResult
    Public UserID As String
    Public ImportResult As PMUserImportResultEnum
    Public Overrides Function ToString() As String
        Return String.Format("User {0} - {1}", UserID, ImportResult)
    End Function

End Class
