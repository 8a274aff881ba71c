''' <summary>
''' Kinds of document entry, numbered 1 through 6 rather than from 0.
''' </summary>
Public Enum DocumentType
  Natif = 1
  Partage = 2
  Personnel = 3
  Document = 4
  Lien = 5
  Directory = 6
End Enum
