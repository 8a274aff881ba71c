''' <summary>
''' Numbers the document kinds, from Natif at 1 to Directory at 6.
''' </summary>
Public Enum DocumentType
    Natif = 1
    Partage = 2
    Personnel = 3
    Document = 4
    Lien = 5
    Directory = 6
End Enum
