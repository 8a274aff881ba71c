Imports System.Xml.Serialization

''' <summary>
''' Writes and reads objects as XML files with the serializer given by the caller.
''' </summary>
Public NotInheritable Class SerializationUtility

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Writes the object to the file (replaced), creating its folder if needed.
    ''' </summary>
    Public Shared Sub SerializeObject(fileName As String, serializer As XmlSerializer, value As Object)
        Dim folder As String = Path.GetDirectoryName(fileName)
        If Not String.IsNullOrEmpty(folder) Then Directory.CreateDirectory(folder)
        Using stream As New FileStream(fileName, FileMode.Create, FileAccess.Write)
            serializer.Serialize(stream, value)
        End Using
    End Sub

    Public Shared Function DeserializeObject(fileName As String, serializer As XmlSerializer) As Object
        Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            Return serializer.Deserialize(stream)
        End Using
    End Function

    ''' <summary>
    ''' Reads the object from the stream (for example an embedded resource); the stream is closed.
    ''' </summary>
    Public Shared Function DeserializeObject(stream As Stream, serializer As XmlSerializer) As Object
        Using stream
            Return serializer.Deserialize(stream)
        End Using
    End Function
End Class
