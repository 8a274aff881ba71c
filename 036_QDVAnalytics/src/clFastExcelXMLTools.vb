Imports System.IO
Imports System.IO.Compression
Imports System.Xml.Linq

''' <summary>
''' Reads an Excel workbook (.xlsx, .xlsm) straight from the XML parts of its package, without
''' loading it into a spreadsheet: quick enough to look at many data sources and reports.
''' </summary>
Public Class clFastExcelXMLTools
    Implements IDisposable

    ''' <summary>
    ''' A defined name of the workbook. RefersTo is the text stored for it, for example
    ''' "Estimate.qdv" with its quotes or Sheet1!$A$1.
    ''' </summary>
    Public Class DefinedNameInfo
        Public Name As String = ""
        Public RefersTo As String = ""
    End Class

    Private _Stream As FileStream = Nothing
    Private _Package As ZipArchive = Nothing

    ''' <summary>
    ''' Opens the workbook's package; ForWriting opens it for update, otherwise it is only read and
    ''' other programs may keep it open.
    ''' </summary>
    Public Sub New(ByVal FullPathToWorkbook As String, ByVal ForWriting As Boolean)
        If ForWriting Then
            _Stream = New FileStream(FullPathToWorkbook, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            _Package = New ZipArchive(_Stream, ZipArchiveMode.Update)
        Else
            _Stream = New FileStream(FullPathToWorkbook, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            _Package = New ZipArchive(_Stream, ZipArchiveMode.Read)
        End If
    End Sub

    ''' <summary>
    ''' The workbook's defined names starting with Prefix (any case), by name.
    ''' </summary>
    Public Function GetAllNames(ByVal Prefix As String) As Dictionary(Of String, DefinedNameInfo)
        Dim Result As New Dictionary(Of String, DefinedNameInfo)
        Dim WorkbookPart As ZipArchiveEntry = _Package.GetEntry(GetWorkbookPartName())
        If IsNothing(WorkbookPart) Then Return Result
        Using PartStream As Stream = WorkbookPart.Open()
            Dim Workbook As XDocument = XDocument.Load(PartStream)
            For Each DefinedName As XElement In Workbook.Descendants().Where(Function(x) x.Name.LocalName = "definedName")
                Dim Name As String = CStr(DefinedName.Attribute("name"))
                If IsNothing(Name) OrElse Not Name.StartsWith(Prefix, StringComparison.OrdinalIgnoreCase) Then Continue For
                If Not Result.ContainsKey(Name) Then
                    Result.Add(Name, New DefinedNameInfo With {.Name = Name, .RefersTo = DefinedName.Value})
                End If
            Next
        End Using
        Return Result
    End Function

    ''' <summary>
    ''' The package part holding the workbook, as the package's relationships name it
    ''' (xl/workbook.xml in files written by Excel).
    ''' </summary>
    Private Function GetWorkbookPartName() As String
        Dim Relationships As ZipArchiveEntry = _Package.GetEntry("_rels/.rels")
        If Not IsNothing(Relationships) Then
            Using RelationshipsStream As Stream = Relationships.Open()
                For Each Relationship As XElement In XDocument.Load(RelationshipsStream).Descendants().Where(Function(x) x.Name.LocalName = "Relationship")
                    If CStr(Relationship.Attribute("Type")).EndsWith("/officeDocument") Then
                        Return CStr(Relationship.Attribute("Target")).TrimStart("/"c)
                    End If
                Next
            End Using
        End If
        Return "xl/workbook.xml"
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not IsNothing(_Package) Then _Package.Dispose()
        If Not IsNothing(_Stream) Then _Stream.Dispose()
        _Package = Nothing
        _Stream = Nothing
    End Sub
End Class
