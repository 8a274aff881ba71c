' Obsolete set interface; its attributes point to Qdv.UserApi.ISet. A set belongs to a
' QdvSetDatabase, and its contents are read and written as a SpreadsheetGear workbook.
Imports System.ComponentModel
Imports Ixdaza.UserApi
<Obsolete("Use Qdv.UserApi.ISet instead.")>
Public Interface QdvSet
    <Obsolete("Use Qdv.UserApi.ISet.ParentDatabase instead.")>
    ReadOnly Property ParentDatabase As QdvSetDatabase

    <Obsolete("Use Qdv.UserApi.ISet.GetWorkbook instead.")>
    Function GetWorkbook() As SpreadsheetGear.IWorkbook

    <Obsolete("Use Qdv.UserApi.ISet.WriteWorkbook instead.")>
    Sub WriteWorkbook(wbook As SpreadsheetGear.IWorkbook)

End Interface
