' Obsolete WBS column description: name, parent name, field type and format string.
Option Strict On
Option Explicit On
Imports Ixdaza.CommonApi

<Obsolete()>
Public Interface IQDVWBSColumn

    Property Name As String
    Property ParentName As String
    Property fieldType As Ixdaza.CommonApi.FieldFormat
    Property FieldFormat As String
End Interface
