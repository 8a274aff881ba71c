Imports Ixdaza.CommonApi

Namespace Fields
Public Interface IColumnFormatting

    ''' <summary>
    ''' Data cells get the full ICellFormatting. Both header rows use the basic set, which has no
    ''' number format or background.
    ''' </summary>
    ReadOnly Property DataFormatting As ICellFormatting
    ReadOnly Property Header1Formatting As IBasicCellFormatting
    ReadOnly Property Header2Formatting As IBasicCellFormatting

    Property ColumnPosition As Integer
    Property ColumnWidth As Integer
    Property Collapsed As Boolean

    ' se true, la colonna non è visibile all'utente con nessun ruolo
    ' se false, l'utente può cambiare la visibilita': collapse true/false
    Property HiddenByAdmin As Boolean

    ''' <summary>
    ''' Separate from HiddenByAdmin and Collapsed. Each of the three is set on its own.
    ''' </summary>
    Property HiddenByUser As Boolean
End Interface
End Namespace
