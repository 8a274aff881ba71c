' Serializable result object with a header identifying a deal and a project, plus a flat list of
' WBS lines. Each line names its parent by identifier and records its depth, with level 0 as root.
' Flags mark fixed-price, duplicated or linked lines, and the related identifiers are kept in
' string lists. A nested enumeration classifies each line and defaults to unknown.
Namespace Quick_Devis.NET
<Serializable()>
Public Class returnedSPIGAOWBS

#Region "Constructors"
    Sub New()
    End Sub
#End Region

#Region "Declarations"
    Public wbs As New List(Of returnedSPIGAOWBS.returnedSPIGAOWBSItem)
    Public dealID As Integer = 0
    Public projectID As String = ""
    Public projectName As String = ""
    Public projectPath As String = ""
    Public projectReference As String = ""
#End Region

#Region "Sub definitions"
    <Serializable()>
    Public Class returnedSPIGAOWBSItem
        Public isPM As Boolean = False
        Public isFixed As Boolean = False
        Public isDuplicated As Boolean = False
        Public duplicatedItems As New List(Of String)
        Public isLinked As Boolean = False
        Public linkedItems As New List(Of String)
        Public description As String = ""
        Public itemType As returnedSPIGAOWBS.typeOfWBSLine = returnedSPIGAOWBS.typeOfWBSLine.unknown
        Public priceNumer As String = ""
        Public itemID As String = ""
        Public itemParent As String = ""
        Public itemLevel As Integer = 0 ' level 0 = root
        Public itemQuantity As Double = 0
        Public itemUnit As String = ""
        ''' <summary>
        ''' Holds the fixed price for a line; its default is zero.
        ''' </summary>
        Public priceIfFixed As Double = 0
    End Class
#End Region

#Region "Enumerations"
    Public Enum typeOfWBSLine
        unknown = 0
        title = 1
        chapter = 2
        price = 3
        amount = 4
        comment = 5
    End Enum
#End Region

End Class
End Namespace
