''' <summary>
''' Workbook output options. The defaults are OpenXML format, protection not kept, headings and
''' gridlines shown, and formulas not kept.
''' </summary>
Public Class WorkbookParameters

    Public Property FileFormat As WorkbookFileFormat = WorkbookFileFormat.OpenXML
    Public Property KeepProtected As Boolean = False
    Public Property ShowHeadingsAndGridlines As Boolean = True
    Public Property KeepFormulas As Boolean = False
End Class
