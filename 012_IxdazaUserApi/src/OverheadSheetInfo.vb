' Pairs a worksheet with its internal name, localized name and SheetKind. All four read-only
' properties are set once, by the constructor.
Imports SpreadsheetGear

Public Class OverheadSheetInfo

    Public ReadOnly Property Sheet As IWorksheet
    Public ReadOnly Property Name As String
    Public ReadOnly Property LocalizedName As String
    Public ReadOnly Property Kind As SheetKind

    Public Sub New(sheet As IWorksheet, name As String, localizedName As String, kind As SheetKind)
        Me.Sheet = sheet
        Me.Name = name
        Me.LocalizedName = localizedName
        Me.Kind = kind
    End Sub
End Class
