' Renders the pages of a PrintDocument into images and draws them in the chosen zoom mode. Each
' time a document is assigned, the control swaps in a PreviewPrintController, collects the page
' images, then puts back the document's own controller and removes its handler. Painting and the
' scroll area both work from the image at StartPage and a scale found from the zoom mode and the
' client size, so changing StartPage, ZoomMode or the control's size recomputes the scroll area
' and repaints. Cancel sets a flag that is checked as each page prints.
Imports System.Drawing.Printing

Namespace Quick_Devis.NET
''' <summary>
''' The page preview of the print preview windows of the reports (ctrlPrintPreview,
''' ctrlPrintPreviewOvh): renders the pages of a PrintDocument into images through a
''' PreviewPrintController, keeps them in a PageImageList and shows them as ZoomMode says, from
''' StartPage on. PageCountChanged tells when the rendered pages change.
''' </summary>
Friend Class CoolPrintPreviewControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Pixels kept around the pages and between the two pages in TwoPages mode.
    ''' </summary>
    Private Const PageMargin As Integer = 8

    Private _Document As PrintDocument
    Private ReadOnly _Pages As New PageImageList
    Private _ZoomMode As ZoomMode = ZoomMode.FullPage
    Private _StartPage As Integer
    ''' <summary>
    ''' Checked by Document_PrintPage on each page and reset at the start of every render.
    ''' </summary>
    Private _Cancel As Boolean
    ''' <summary>
    ''' Keeps a call made while a print is running from starting a second print.
    ''' </summary>
    Private _Rendering As Boolean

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
            Return _Document
        End Get
        Set(value As PrintDocument)
            _Document = value
            RenderPages()
        End Set
    End Property

    Public ReadOnly Property PageCount As Integer
        Get
            Return _Pages.Count
        End Get
    End Property

    ''' <summary>The first page shown (0-based), kept within the rendered pages.</summary>
    Public Property StartPage As Integer
        Get
            Return _StartPage
        End Get
        Set(value As Integer)
            ' Clamps into 0 to Count-1. With 5 pages, 7 becomes 4; with no pages, Min gives -1 and
            ' Max raises it to 0.
            value = Math.Max(0, Math.Min(value, _Pages.Count - 1))
            If value = _StartPage Then Return
            _StartPage = value
            UpdateScrollSize()
            Invalidate()
            RaiseEvent StartPageChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public Property ZoomMode As ZoomMode
        Get
            Return _ZoomMode
        End Get
        Set(value As ZoomMode)
            _ZoomMode = value
            UpdateScrollSize()
            Invalidate()
        End Set
    End Property

    ''' <summary>Stops a rendering in progress; the pages rendered so far stay.</summary>
    Public Sub Cancel()
        _Cancel = True
    End Sub

    Private Sub RenderPages()
        ' Images are disposable, so they are disposed before the list drops them.
        For Each Page As Image In _Pages
            Page.Dispose()
        Next
        _Pages.Clear()
        _StartPage = 0
        _Cancel = False
        If _Document IsNot Nothing AndAlso Not _Rendering Then
            _Rendering = True
            ' Restored in Finally, so later real printing uses the document's own controller.
            Dim PreviousController As PrintController = _Document.PrintController
            Dim Controller As New PreviewPrintController()
            ' Lets the control check the cancel flag for each page as it prints.
            AddHandler _Document.PrintPage, AddressOf Document_PrintPage
            Try
                _Document.PrintController = Controller
                _Document.Print()
                ' After a cancel, Print returns normally and only the pages already printed come
                ' back here.
                For Each Info As PreviewPageInfo In Controller.GetPreviewPageInfo()
                    _Pages.Add(Info.Image)
                Next
            Catch ex As Exception
                ' Without a printer, or with a failing page, the preview shows the pages rendered.
            Finally
                RemoveHandler _Document.PrintPage, AddressOf Document_PrintPage
                _Document.PrintController = PreviousController
                _Rendering = False
            End Try
        End If
        UpdateScrollSize()
        Invalidate()
        RaiseEvent PageCountChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub Document_PrintPage(sender As Object, e As PrintPageEventArgs)
        ' Processes pending window messages between pages, so a click that calls Cancel can take
        ' effect during the print.
        System.Windows.Forms.Application.DoEvents()
        If _Cancel Then e.Cancel = True
    End Sub

    ''' <summary>The scale of a page (its size in pixels) for the zoom mode and the room of the control.</summary>
    Private Function PageScale(PageSize As Size) As Double
        Dim Area As Size = ClientSize
        Dim FitWidth As Double = (Area.Width - 2 * PageMargin) / CDbl(Math.Max(1, PageSize.Width))
        Dim FitHeight As Double = (Area.Height - 2 * PageMargin) / CDbl(Math.Max(1, PageSize.Height))
        ' Example with a client area of 816x600 and an 850x1100 page: FitWidth is 800/850, about
        ' 0.941, and FitHeight is 584/1100, about 0.531. FullPage uses the smaller value, 0.531.
        ' TwoPages uses min(792/1700 ≈ 0.466, 0.531) = 0.466. Every mode except ActualSize and
        ' Custom has a floor of 0.05.
        Select Case _ZoomMode
            Case ZoomMode.ActualSize, ZoomMode.Custom
                Return 1.0
            Case ZoomMode.PageWidth
                Return Math.Max(0.05, FitWidth)
            Case ZoomMode.TwoPages
                Return Math.Max(0.05, Math.Min((Area.Width - 3 * PageMargin) / CDbl(Math.Max(1, 2 * PageSize.Width)), FitHeight))
            Case Else
                Return Math.Max(0.05, Math.Min(FitWidth, FitHeight))
        End Select
    End Function

    Private Sub UpdateScrollSize()
        If _Pages.Count = 0 OrElse _StartPage >= _Pages.Count Then
            AutoScrollMinSize = Size.Empty
            Return
        End If
        Dim PageSize As Size = _Pages(_StartPage).Size
        Dim Scale As Double = PageScale(PageSize)
        ' Only these modes can make the page larger than the view, so only they need a scroll
        ' area. FullPage and TwoPages always fit.
        If _ZoomMode = ZoomMode.ActualSize OrElse _ZoomMode = ZoomMode.Custom OrElse _ZoomMode = ZoomMode.PageWidth Then
            AutoScrollMinSize = New Size(CInt(PageSize.Width * Scale) + 2 * PageMargin, CInt(PageSize.Height * Scale) + 2 * PageMargin)
        Else
            AutoScrollMinSize = Size.Empty
        End If
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        ' A new client size changes the fit scales, so the scroll area is recomputed.
        UpdateScrollSize()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        If _Pages.Count = 0 OrElse _StartPage >= _Pages.Count Then Return
        ' TwoPages shows one page when StartPage is the last page.
        Dim Shown As Integer = If(_ZoomMode = ZoomMode.TwoPages AndAlso _StartPage + 1 < _Pages.Count, 2, 1)
        Dim PageSize As Size = _Pages(_StartPage).Size
        Dim Scale As Double = PageScale(PageSize)
        Dim Width As Integer = CInt(PageSize.Width * Scale)
        Dim Height As Integer = CInt(PageSize.Height * Scale)
        ' Centres the page row, keeps it at least PageMargin from the edge, and shifts it by the
        ' scroll offset, which is negative when scrolled. Both pages use the size of the first
        ' page.
        Dim X As Integer = Math.Max(PageMargin, (ClientSize.Width - (Shown * Width + (Shown - 1) * PageMargin)) \ 2) + AutoScrollPosition.X
        Dim Y As Integer = Math.Max(PageMargin, (ClientSize.Height - Height) \ 2) + AutoScrollPosition.Y
        For i As Integer = 0 To Shown - 1
            Dim Bounds As New Rectangle(X + i * (Width + PageMargin), Y, Width, Height)
            ' The shadow is offset by 3 pixels and drawn first, so the page covers all of it
            ' except its right and bottom edges.
            e.Graphics.FillRectangle(Brushes.DimGray, New Rectangle(Bounds.X + 3, Bounds.Y + 3, Width, Height))
            e.Graphics.FillRectangle(Brushes.White, Bounds)
            e.Graphics.DrawImage(_Pages(_StartPage + i), Bounds)
            e.Graphics.DrawRectangle(Pens.Black, Bounds)
        Next
    End Sub

End Class
End Namespace
