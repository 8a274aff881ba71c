Imports System.Xml.Serialization

Namespace QDAPI

    Partial Public Class Estimate

#Region "Images of the inputs of sets (user API)"

        ''' <summary>
        ''' The inputs of a set kept in the image of the set (SetImage) in the format of the user API;
        ''' Nothing when the blob is empty or is not such an image (e.g. a workbook).
        ''' </summary>
        Public Shared Function GetInputFieldsInUserApiFormatFromBlob(Blob As Byte()) As Ixdaza.CommonApi.SetImageManagement.InputFieldsFromSetImage
            If Blob Is Nothing OrElse Blob.Length = 0 Then Return Nothing
            Dim serializer As New XmlSerializer(GetType(Ixdaza.CommonApi.SetImageManagement.InputFieldsFromSetImage))
            Try
                Using stream As New IO.MemoryStream(BlobManager.Inflate(Blob))
                    Return CType(serializer.Deserialize(stream), Ixdaza.CommonApi.SetImageManagement.InputFieldsFromSetImage)
                End Using
            Catch ex As InvalidOperationException
                Return Nothing
            Catch ex As IO.InvalidDataException
                Return Nothing
            End Try
        End Function

        ''' <summary>The image of a set (SetImage, compressed) holding inputs given in the format of the user API.</summary>
        Public Shared Function GetBlobFromInputFieldsInUserApiFormat(Inputs As Ixdaza.CommonApi.SetImageManagement.InputFieldsFromSetImage) As Byte()
            If Inputs Is Nothing Then Return Nothing
            Dim serializer As New XmlSerializer(GetType(Ixdaza.CommonApi.SetImageManagement.InputFieldsFromSetImage))
            Using stream As New IO.MemoryStream
                serializer.Serialize(stream, Inputs)
                Return BlobManager.Deflate(stream.ToArray())
            End Using
        End Function

#End Region

    End Class

End Namespace

' The inputs of a set as the user API passes them (SetImageType of the same namespace is in FldTypesEnum.vb).
Namespace Ixdaza.CommonApi.SetImageManagement

    ''' <summary>The inputs of a set (the fields its user typed) as the user API gives and takes them.</summary>
    <Serializable>
    Public Class InputFieldsFromSetImage
        ''' <summary>The mnemonic of the set (the article or set the inputs belong to).</summary>
        Public Property SetName As String = ""
        ''' <summary>The inputs in the order of the set.</summary>
        Public Property Inputs As New List(Of InputFieldFromSetImage)

        ''' <summary>The value of an input by name (Nothing when the set has no such input).</summary>
        Public Function GetValue(name As String) As String
            Dim found = Inputs.Find(Function(i) String.Equals(i.Name, name, StringComparison.OrdinalIgnoreCase))
            Return If(found Is Nothing, Nothing, found.Value)
        End Function

        ''' <summary>Sets the value of an input (added when missing).</summary>
        Public Sub SetValue(name As String, value As String)
            Dim found = Inputs.Find(Function(i) String.Equals(i.Name, name, StringComparison.OrdinalIgnoreCase))
            If found Is Nothing Then
                Inputs.Add(New InputFieldFromSetImage With {.Name = name, .Value = value})
            Else
                found.Value = value
            End If
        End Sub
    End Class

    ''' <summary>One input of a set: its name, its value as text, and where it sits in the set image.</summary>
    <Serializable>
    Public Class InputFieldFromSetImage
        Public Property Name As String = ""
        Public Property Value As String = ""
        Public Property Description As String = ""
        Public Property SheetName As String = ""
        Public Property Address As String = ""
    End Class

End Namespace
