''' <summary>
''' "Proxy version" is the version of the machinery of maintaining compatibility with
''' with old versions of the file, and old versions of the user API automation scripts (macros).
''' Normally, validity verification of an automation script (macro) created for an older version of he API
''' is executed by the API proxy, using a list of changes in the API interfaces.
''' There is a one-to-one relationship between the numbering of the files versions (as stored in the file system) and the proxy version
''' Starting from version 3, it is numbered like this:
''' 1st digit: proxy version when an interface change occurred
''' 2nd digit: version of the interface change in that version
''' Here is the history of compatibility versions.
''' 
''' file version 284: proxy version 1, interface changes version 0
''' file version 286: proxy version 1, interface changes version 1
''' file version 287: proxy version 2, interface changes version 0
''' file version 288: proxy version 3, interface changes version 0 (we added a first interface change in this proxy version)
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
Public Module ProxyVersion
    ''' <summary>
    ''' The name and the number must stay in step; the number is also what file version -1 maps to.
    ''' </summary>
    Public Const ProxyVersionName As String = "3.0"
    Public Const ProxyVersionNumber As Integer = 3

    ''' <summary>
    ''' Values below 287 give 1, values from 287 up to but not including 288 give 2, and values of
    ''' 288 and above give 3. For example, 286.05 gives 1 and 288.06 gives 3. The value -1 is reserved
    ''' and returns ProxyVersionNumber.
    ''' </summary>
    Friend Function GetProxyVersionFromEstimateFileVersion(estimateFileVersion As Decimal) As Integer
        If estimateFileVersion = -1D Then Return ProxyVersionNumber ' for tests

        If estimateFileVersion < 287D Then
            Return 1
        Else
            If estimateFileVersion < 288D Then
                Return 2
            Else
                Return 3
            End If
        End If
    End Function

End Module
