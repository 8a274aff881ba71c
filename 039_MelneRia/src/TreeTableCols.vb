' Names the tree table's columns, numbered from zero in declared order.
Option Explicit On
Option Infer Off
Option Strict On
Public Enum TreeTableCols
    FAMILYVALUE
    FAMILYTEXT
    ROWID
    MODIFIED
    SHOWNNAMEFULL
End Enum
