' Serializable wrapper around one GanttImage, exposed through a read-write Value property.
Imports QDAPI

Namespace Quick_Devis.NET
<Serializable()> _
Public Class clClipBoardGanttImage
    Private Image As GanttImage

    Public Sub New(ByVal GanttImage As GanttImage)
        Image = GanttImage
    End Sub

    Public Property Value() As GanttImage
        Get
            Return Image
        End Get
        Set(ByVal value As GanttImage)
            Image = value
        End Set
    End Property
End Class
End Namespace
