''' <summary>
''' A named list of page images with nothing added to List(Of Image).
''' </summary>
Friend Class PageImageList
    Inherits List(Of Image)
End Class
