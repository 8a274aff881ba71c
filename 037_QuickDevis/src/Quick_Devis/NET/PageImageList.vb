' Names a list of Image objects; it adds no members.
Namespace Quick_Devis.NET
Class PageImageList
    Inherits List(Of Image)

End Class
End Namespace
