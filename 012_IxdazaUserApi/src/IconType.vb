' Icon kinds numbered from Information = 0, hidden from editor browsing.
Imports System.ComponentModel

<EditorBrowsable(EditorBrowsableState.Never)>
Public Enum IconType
    Information = 0
    Exclamation
    Critical
    Question
End Enum
