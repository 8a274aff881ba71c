' Shows every version of one estimate line in a separate spreadsheet window placed over the
' estimate form's minutes view. clMinutes loads the rows into wbView. ShowGuid refreshes the data
' for a given GUID, and only on its first call does it size and position the window. After that,
' horizontal scrolling in this window is copied back to the minutes view.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms

Namespace Quick_Devis.NET
Partial Public Class frmShowAllVersions

    Private clMinutes As clMinutes
    ''' <summary>
    ''' True until the first ShowGuid call has done the one-time alignment.
    ''' </summary>
    Private FirstGuid As Boolean = True

    Public Sub New(frmestimate As frmEstimate)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        wbView.BackgroundCalculation = False
        ' Estimate form whose minutes view supplies the zoom, scroll position and screen location
        ' this window matches.
        Me.frmestimate = frmestimate

        clMinutes = New clMinutes(frmestimate)
        clMinutes.InitializeForShowAllVersions(wbView)
    End Sub


    Public Sub ShowGuid(Guid As String)
        clMinutes.ShowVersionsForGuid(Guid)

        ' Shown with the estimate form as owner.
        If Visible = False Then Show(frmestimate)

        If FirstGuid Then
            wbView.ActiveWorksheetWindowInfo.Zoom = frmestimate.wbViewMinutes.ActiveWorksheetWindowInfo.Zoom
            wbView.ActiveWorksheetWindowInfo.Panes(3).ScrollColumn = frmestimate.wbViewMinutes.ActiveWorksheetWindowInfo.Panes(3).ScrollColumn

            Dim PosX As Integer
            Dim PosY As Integer
            Dim Width As Integer
            Dim Height As Integer

            wbView.GetCoordinatesOfActivecell(PosX, PosY, Width, Height, wbView.ActiveWorksheet.Cells(wbView.ActiveWorksheet.UsedRange.RowCount - 1, 0))
            ' The coordinates of the last used row give its offset, so the window fits all version
            ' rows plus 60 pixels of chrome, with a 300-pixel cap.
            Me.Height = Math.Min(300, Height + 60)

            Dim LeftCol As Integer
            Dim RangeMinutes As IRange = frmestimate.wbViewMinutes.ActiveCell

            frmestimate.wbViewMinutes.GetCoordinatesOfActivecell(PosX, LeftCol, Width, Height, frmestimate.wbViewMinutes.ActiveWorksheet.Cells(RangeMinutes.Row, 0))
            ' The second output coordinate of the active minutes row's first cell is compared with
            ' the one for this view's last row. The difference plus 8 pixels widens the window and
            ' shifts it left by the same amount.
            Me.Width = frmestimate.wbViewMinutes.Width + (PosY - LeftCol + 8)

            Dim myPoint As Point = frmestimate.wbViewMinutes.PointToScreen(New Point(0, Height))
            myPoint.X = myPoint.X - (PosY - LeftCol + 8)
            Me.Location = myPoint
            FirstGuid = False
        End If

        ' Selects the top-left cell first, then the whole last used row, which holds the selection
        ' on the bottom version row.
        wbView.RangeSelection = wbView.ActiveWorksheet.Cells(0, 0)
        wbView.RangeSelection = wbView.ActiveWorksheet.Cells(wbView.ActiveWorksheet.UsedRange.RowCount - 1, 0).EntireRow
    End Sub

    Public Sub ClearData()
        clMinutes.ClearData()
    End Sub

    ''' <summary>
    ''' Mirrors pane 3's scroll column onto the minutes view so that both grids keep the same
    ''' columns in view.
    ''' </summary>
    Private Sub wbView_ScrollPositionChanged(sender As Object, e As ScrollPositionChangedEventArgs) Handles wbView.ScrollPositionChanged
        frmestimate.wbViewMinutes.ActiveWorksheetWindowInfo.Panes(3).ScrollColumn = wbView.ActiveWorksheetWindowInfo.Panes(3).ScrollColumn
    End Sub
End Class
End Namespace
