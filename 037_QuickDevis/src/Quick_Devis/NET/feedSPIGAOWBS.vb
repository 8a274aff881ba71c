' Serializable container for a flat list of items, each holding an identifier, a price and a
' quantity.
Namespace Quick_Devis.NET
<Serializable()>
Public Class feedSPIGAOWBS
    Public itemList As New List(Of feedSPIGAOWBS.itemToFeedSPIGAO)

#Region "Sub definitions"
    <Serializable()>
    Public Class itemToFeedSPIGAO
        Public itemID As String
        Public price As Double
        Public quantity As Double
    End Class
#End Region

End Class
End Namespace
