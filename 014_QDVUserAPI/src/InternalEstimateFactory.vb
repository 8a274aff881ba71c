''' <summary>
''' Gives the user API the estimate behind a file: the one already opened in this process when there
''' is one, else the file opened with the API. The program (037) derives from it to give each estimate
''' it opens its editing window.
''' </summary>
<Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
Public Class InternalEstimateFactory

    Private ReadOnly _QdvApi As QDAPI.Common

    Public Sub New(qdvApi As QDAPI.Common)
        If qdvApi Is Nothing Then Throw New ArgumentNullException("qdvApi")
        _QdvApi = qdvApi
    End Sub

    Protected ReadOnly Property QdvApi As QDAPI.Common
        Get
            Return _QdvApi
        End Get
    End Property

    ''' <summary>
    ''' The estimate of the file: an opened estimate with the same file is returned as it is;
    ''' otherwise the file is opened from disk, as a recorded (opened) estimate, or, forReadOnly, as a
    ''' working copy for reading only.
    ''' </summary>
    Protected Friend Overridable Function GetEstimate(file As String, forReadOnly As Boolean) As QDAPI.Estimate
        Dim fullName As String = IO.Path.GetFullPath(file)
        For Each openedEstimate As QDAPI.Estimate In QdvApi.GetAllOpenedEstimates()
            If openedEstimate.FullPathOnDisk <> "" AndAlso String.Equals(IO.Path.GetFullPath(openedEstimate.FullPathOnDisk), fullName, StringComparison.OrdinalIgnoreCase) Then Return openedEstimate
        Next
        If forReadOnly Then
            Return QdvApi.OpenEstimate(fullName, True)
        End If
        Return QdvApi.OpenEstimate(fullName, 1, True)
    End Function

End Class
