' Renders each page of a PrintDocument once into a list of images, then paints from that list, so
' zooming, scrolling and page changes never print again. Setting Document calls RenderPages, which
' lends the document a PreviewPrintController, prints, collects the page images and gives the
' document back its own controller. PageScale turns the zoom mode and client size into one scale
' that UpdateScrollSize and OnPaint share. _cancel and _rendering link RenderPages to the
' PrintPage handler, which pumps messages while printing.
Imports System.Drawing.Printing

''' <summary>
''' The page preview of the backstage print page: renders the pages of a PrintDocument into images
''' (through a PreviewPrintController) and shows them as the ZoomMode says, from StartPage on.
''' PageCountChanged tells when the rendered pages change.
''' </summary>
Friend Class CoolPrintPreviewControl
    Inherits System.Windows.Forms.UserControl

    Private _document As PrintDocument
    ''' <summary>
    ''' The control owns these images and disposes them before each new rendering.
    ''' </summary>
    Private _pages As New List(Of Image)
    Private _zoomMode As ZoomMode = ZoomMode.FullPage
    Private _zoom As Double = 1.0
    Private _startPage As Integer
    Private _cancel As Boolean
    Private _rendering As Boolean

    Public Event PageCountChanged As EventHandler
    Public Event StartPageChanged As EventHandler

    Public Sub New()
        SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
        BackColor = SystemColors.AppWorkspace
        AutoScroll = True
    End Sub

    ''' <summary>The document previewed; setting it renders its pages again (Nothing clears the preview).</summary>
    Public Property Document As PrintDocument
        Get
            Return _document
        End Get
        Set(value As PrintDocument)
            _document = value
            RenderPages()
        End Set
    End Property

    Public ReadOnly Property PageCount As Integer
        Get
            Return _pages.Count
        End Get
    End Property

    ''' <summary>The first page shown (0-based), kept within the rendered pages.</summary>
    Public Property StartPage As Integer
        Get
            Return _startPage
        End Get
        Set(value As Integer)
            ' With no pages the first clamp gives -1 and the second raises it to 0; with 5 pages,
            ' 9 becomes 4.
            If value > _pages.Count - 1 Then value = _pages.Count - 1
            If value < 0 Then value = 0
            If value = _startPage Then Return
            _startPage = value
            UpdateScrollSize()
            Invalidate()
            RaiseEvent StartPageChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public Property ZoomMode As ZoomMode
        Get
            Return _zoomMode
        End Get
        Set(value As ZoomMode)
            _zoomMode = value
            UpdateScrollSize()
            Invalidate()
        End Set
    End Property

    ''' <summary>The scale used with ZoomMode.Custom (1 = actual size).</summary>
    Public Property Zoom As Double
        Get
            Return _zoom
        End Get
        Set(value As Double)
            ' A zero or negative value keeps the old zoom, but the mode still switches to Custom.
            If value > 0 Then _zoom = value
            _zoomMode = ZoomMode.Custom
            UpdateScrollSize()
            Invalidate()
        End Set
    End Property

    ''' <summary>Stops a rendering in progress; the pages rendered so far stay.</summary>
    Public Sub Cancel()
        _cancel = True
    End Sub

    Private Sub RenderPages()
        For Each page In _pages
            page.Dispose()
        Next
        _pages.Clear()
        _startPage = 0
        ' Clearing the flag here means a Cancel made before this rendering does not stop it.
        _cancel = False
        ' the document rendered: the pages' DoEvents may give the control another one meanwhile
        Dim document As PrintDocument = _document
        ' A rendering started while another runs only clears the list; the running one, which
        ' holds its own document in this local, fills it.
        If document IsNot Nothing AndAlso Not _rendering Then
            _rendering = True
            ' Restored in Finally, so the document prints through its own controller again
            ' afterwards, even if printing throws.
            Dim previousController As PrintController = document.PrintController
            Dim controller As New PreviewPrintController()
            ' The handler is attached only for this print, so pages printed elsewhere are not
            ' affected by Cancel.
            AddHandler document.PrintPage, AddressOf Document_PrintPage
            Try
                document.PrintController = controller
                document.Print()
                For Each info As PreviewPageInfo In controller.GetPreviewPageInfo()
                    _pages.Add(info.Image)
                Next
            Catch ex As Exception
                ' No printer or a failing page: the preview shows the pages it could render.
            Finally
                RemoveHandler document.PrintPage, AddressOf Document_PrintPage
                document.PrintController = previousController
                _rendering = False
            End Try
        End If
        UpdateScrollSize()
        Invalidate()
        RaiseEvent PageCountChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub Document_PrintPage(sender As Object, e As PrintPageEventArgs)
        ' Pumping messages here lets a Cancel click reach _cancel; setting e.Cancel then stops
        ' printing after this page.
        System.Windows.Forms.Application.DoEvents()
        If _cancel Then e.Cancel = True
    End Sub

    ''' <summary>The scale of a page for the current mode, from the page size in pixels.</summary>
    Private Function PageScale(pageSize As Size) As Double
        Dim margin As Integer = 8
        Dim area As Size = ClientSize
        Select Case _zoomMode
            Case ZoomMode.ActualSize
                Return 1.0
            Case ZoomMode.PageWidth
                ' The 0.05 floor keeps a tiny window from giving a zero or negative scale, and
                ' Math.Max(1, ...) guards a zero-sized page; a client 816 wide and a page 800 wide
                ' give (816 - 16) / 800 = 1.0.
                Return Math.Max(0.05, (area.Width - 2 * margin) / CDbl(Math.Max(1, pageSize.Width)))
            Case ZoomMode.TwoPages
                ' Fits two pages side by side, with three margins across and two down.
                Return Math.Max(0.05, Math.Min((area.Width - 3 * margin) / CDbl(Math.Max(1, 2 * pageSize.Width)), (area.Height - 2 * margin) / CDbl(Math.Max(1, pageSize.Height))))
            Case ZoomMode.Custom
                Return _zoom
            Case Else
                ' Fits the whole page; a 500 x 700 client and an 850 x 1100 page give min(484 /
                ' 850, 684 / 1100) = about 0.569.
                Return Math.Max(0.05, Math.Min((area.Width - 2 * margin) / CDbl(Math.Max(1, pageSize.Width)), (area.Height - 2 * margin) / CDbl(Math.Max(1, pageSize.Height))))
        End Select
    End Function

    Private Sub UpdateScrollSize()
        If _pages.Count = 0 OrElse _startPage >= _pages.Count Then
            AutoScrollMinSize = Size.Empty
            Return
        End If
        Dim pageSize As Size = _pages(_startPage).Size
        Dim scale As Double = PageScale(pageSize)
        ' Only the modes that can outgrow the window get a scroll area, with 16 for the two
        ' 8-pixel margins; the fitting modes need none.
        If _zoomMode = ZoomMode.ActualSize OrElse _zoomMode = ZoomMode.Custom OrElse _zoomMode = ZoomMode.PageWidth Then
            AutoScrollMinSize = New Size(CInt(pageSize.Width * scale) + 16, CInt(pageSize.Height * scale) + 16)
        Else
            AutoScrollMinSize = Size.Empty
        End If
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        UpdateScrollSize()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        If _pages.Count = 0 OrElse _startPage >= _pages.Count Then Return
        ' A second page is shown only when one exists after StartPage.
        Dim shown As Integer = If(_zoomMode = ZoomMode.TwoPages AndAlso _startPage + 1 < _pages.Count, 2, 1)
        ' Both pages are drawn at the start page's size and scale.
        Dim pageSize As Size = _pages(_startPage).Size
        Dim scale As Double = PageScale(pageSize)
        Dim width As Integer = CInt(pageSize.Width * scale)
        Dim height As Integer = CInt(pageSize.Height * scale)
        Dim totalWidth As Integer = shown * width + (shown - 1) * 8
        ' Centres the pages but keeps them at least 8 pixels from the edge; AutoScrollPosition is
        ' zero or negative, so adding it shifts them with the scroll.
        Dim x As Integer = Math.Max(8, (ClientSize.Width - totalWidth) \ 2) + AutoScrollPosition.X
        Dim y As Integer = Math.Max(8, (ClientSize.Height - height) \ 2) + AutoScrollPosition.Y
        For i As Integer = 0 To shown - 1
            Dim bounds As New Rectangle(x + i * (width + 8), y, width, height)
            ' The shadow, offset by 3 pixels, is drawn first so the page covers all of it but a
            ' strip on the right and bottom.
            e.Graphics.FillRectangle(Brushes.DimGray, New Rectangle(bounds.X + 3, bounds.Y + 3, width, height))
            e.Graphics.FillRectangle(Brushes.White, bounds)
            e.Graphics.DrawImage(_pages(_startPage + i), bounds)
            e.Graphics.DrawRectangle(Pens.Black, bounds)
        Next
    End Sub

End Class
