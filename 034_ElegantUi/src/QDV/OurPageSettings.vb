' Holds print page-setup values with working defaults and moves them between three places.
' Serialize and Deserialize turn them into XML text and back. GetPageSettings reads them from a
' SpreadsheetGear worksheet's PageSetup, and SetPageSettings writes them back while filling
' file-name codes into headers and footers. PrinterName, IncludeGrid, MultiPage and
' OverlappingPixels travel only through the XML round trip and are never copied to or from a
' sheet.
Namespace QDV
Public Class OurPageSettings
  Public PrinterName As String = "" 'will keep any windows printer name
  ''' <summary>
  ''' Kept as the integer value of SpreadsheetGear.PaperSize and cast to and from that enum in
  ''' GetPageSettings and SetPageSettings.
  ''' </summary>
  Public PaperSize As Integer = 9 ' use SpreadsheetGear for paper size
  Public Landscape As Boolean = False
  Public BlackAndWhite As Boolean = False
  Public HeaderMargin As Double = 22
  Public FooterMargin As Double = 22
  Public TopMargin As Double = 54
  Public BottomMargin As Double = 54
  Public LeftMargin As Double = 50
  Public RightMargin As Double = 50
  Public CenterHorizontally As Boolean = True
  Public CenterVertically As Boolean = False
  Public CenterHeader As String = "" 'put any header text wanted in center
  Public LeftHeader As String = "" 'put any header text wanted on left
  Public RightHeader As String = "" 'put any header text wanted on right
  Public CenterFooter As String = "" 'put any footer text wanted in center
  Public LeftFooter As String = "" 'put any footer text wanted on left
  Public RightFooter As String = "" 'put any footer text wanted on right

  ''' <summary>
  ''' FitToPages decides whether SetPageSettings applies FitToPagesWide and FitToPagesTall or
  ''' applies Zoom instead.
  ''' </summary>
  Public FitToPages As Boolean = False
  Public FitToPagesWide As Integer = 1
  Public FitToPagesTall As Integer = 1
  Public Zoom As Integer = 100

  Public IncludeGrid As Boolean
  Public MultiPage As Boolean
  Public OverlappingPixels As Integer

  ''' <summary>
  ''' XmlSerializer is built for the runtime type and writes every public field into the
  ''' StringBuilder, which still holds the text after the writer is closed.
  ''' </summary>
  Public Function Serialize() As String
    Dim xmlserialize As New Xml.Serialization.XmlSerializer(Me.GetType)
    Dim sb As New System.Text.StringBuilder
    Using sw As New IO.StringWriter(sb)
      xmlserialize.Serialize(sw, Me)
    End Using

    Return sb.ToString
  End Function

  ''' <summary>
  ''' The fresh instance only supplies the type for the serializer and is replaced by the parsed
  ''' object. Fields missing from the XML keep their declared defaults, and malformed XML makes
  ''' XmlSerializer throw.
  ''' </summary>
  Public Shared Function Deserialize(str As String) As OurPageSettings
    Dim out As New OurPageSettings
    Dim xmlserialize As New Xml.Serialization.XmlSerializer(out.GetType)
    Using sw As New IO.StringReader(str)
      out = CType(xmlserialize.Deserialize(sw), OurPageSettings)
      sw.Close()
    End Using

    Return out
  End Function

  ''' <summary>
  ''' Starts from a default instance, so fields not read from the sheet keep their defaults. Header
  ''' and footer text is copied raw, leaving codes such as &amp;F in place.
  ''' </summary>
  Public Shared Function GetPageSettings(Sheet As SpreadsheetGear.IWorksheet) As OurPageSettings
    Dim OPS As New OurPageSettings
    With Sheet.PageSetup
      OPS.PaperSize = CInt(.PaperSize)
      OPS.Landscape = (.Orientation = SpreadsheetGear.PageOrientation.Landscape)
      OPS.CenterHeader = .CenterHeader
      OPS.CenterFooter = .CenterFooter
      OPS.LeftHeader = .LeftHeader
      OPS.LeftFooter = .LeftFooter
      OPS.RightHeader = .RightHeader
      OPS.RightFooter = .RightFooter
      OPS.TopMargin = .TopMargin
      OPS.BottomMargin = .BottomMargin
      OPS.LeftMargin = .LeftMargin
      OPS.RightMargin = .RightMargin
      OPS.HeaderMargin = .HeaderMargin
      OPS.FooterMargin = .FooterMargin
      OPS.CenterHorizontally = .CenterHorizontally
      OPS.CenterVertically = .CenterVertically
      OPS.BlackAndWhite = .BlackAndWhite
      OPS.FitToPages = .FitToPages
      OPS.FitToPagesTall = .FitToPagesTall
      OPS.FitToPagesWide = .FitToPagesWide
      OPS.Zoom = .Zoom
    End With

    Return OPS
  End Function

  ''' <summary>
  ''' Applies the settings to the sheet, expanding &amp;F to the file name and &amp;Z to its folder
  ''' in each header and footer.
  ''' </summary>
  Public Sub SetPageSettings(Sheet As SpreadsheetGear.IWorksheet, FullFileName As String)
    With Sheet.PageSetup
      .PaperSize = CType(PaperSize, SpreadsheetGear.PaperSize)
      .Orientation = If(Landscape, SpreadsheetGear.PageOrientation.Landscape, SpreadsheetGear.PageOrientation.Portrait)

      Dim Directory As String = ""
      ' If no path is given or parsing it fails, &F is replaced by itself and stays a code, while
      ' &Z becomes empty.
      Dim FileName As String = "&F"
      If FullFileName <> "" Then
        Try
          Directory = IO.Path.GetDirectoryName(FullFileName)
          ' The trailing backslash lets "&Z&F" join into a full path, so C:\Data\Plan.xlsx yields
          ' "C:\Data\" and "Plan.xlsx", which combine back to C:\Data\Plan.xlsx.
          If Directory <> "" Then Directory += "\"
          FileName = IO.Path.GetFileName(FullFileName)
        Catch ex As Exception
          'just skip as needed
        End Try
      End If

      .CenterHeader = CenterHeader.Replace("&F", FileName).Replace("&Z", Directory)
      .CenterFooter = CenterFooter.Replace("&F", FileName).Replace("&Z", Directory)
      .LeftHeader = LeftHeader.Replace("&F", FileName).Replace("&Z", Directory)
      .LeftFooter = LeftFooter.Replace("&F", FileName).Replace("&Z", Directory)
      .RightHeader = RightHeader.Replace("&F", FileName).Replace("&Z", Directory)
      .RightFooter = RightFooter.Replace("&F", FileName).Replace("&Z", Directory)

      .TopMargin = TopMargin
      .BottomMargin = BottomMargin
      .LeftMargin = LeftMargin
      .RightMargin = RightMargin
      .HeaderMargin = HeaderMargin
      .FooterMargin = FooterMargin
      .CenterHorizontally = CenterHorizontally
      .CenterVertically = CenterVertically

      .BlackAndWhite = BlackAndWhite

      .FitToPages = FitToPages

      ' Only the active scaling mode is written. With FitToPages off, the sheet's existing page
      ' counts are left untouched, and with it on, its Zoom is left untouched.
      If FitToPages Then
        .FitToPagesWide = FitToPagesWide
        .FitToPagesTall = FitToPagesTall
      Else
        .Zoom = Zoom
      End If
    End With

  End Sub

End Class
End Namespace
