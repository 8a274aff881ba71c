''' <summary>
''' Holds thirteen public string fields, each a distinct text with a shared prefix, so other code
''' can use one shared name per item kind instead of repeating literals. They are writable fields,
''' not constants, so reassigning one changes it for every reader.
''' </summary>
Public Module DragDrop
    Public DragArticleRefs As String = "QDV_ArticleRefs"
    Public DragArticles As String = "QDV_Articles"
    Public DragBranches As String = "QDV_Branches"
    Public DragWBVCell As String = "QDV_WBVCell"
    Public DragOverheadCell As String = "QDV_OverheadCell"
    Public DragMinutesCell As String = "QDV_MinutesCell"
    Public DragNomenclaturesCell As String = "QDV_NomenclaturesCell"
    Public DragBoQCell As String = "QDV_BoQCell"
    Public DragPageBreak As String = "QDV_PageBreak"
    Public DragMinutes As String = "QDV_Minutes"
    Public DragLineFromBuilder As String = "QDV_LineFromBuilder"
    Public DragWordFromBuilder As String = "QDV_WordFromBuilder"
    Public DragBufferID As String = "QDV_BufferID"

End Module
