Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms

Namespace Quick_Devis.NET
''' <summary>
''' Shows the item of the WBS selected in the BoQ as every earlier version of the estimate holds
''' it, one row per version, under the BoQ (as frmShowAllVersions does for the minutes). The rows
''' are written by the BoQ of the estimate (clBoq.ShowVersionsForGuid).
''' </summary>
Public Class frmShowAllVersionsWBS
    Inherits System.Windows.Forms.Form

    Friend WithEvents wbView As MelneRia.MyWorkbookView
    ''' <summary>
    ''' The window is sized and placed only on the first call, so later calls keep the user's size
    ''' and position.
    ''' </summary>
    Private FirstGuid As Boolean = True

    Public Sub New(frmestimate As frmEstimate)
        InitializeComponent()
        wbView.BackgroundCalculation = False
        Me.frmestimate = frmestimate
        frmestimate.clBoq.InitializeForShowAllVersions(wbView)
    End Sub

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        wbView = New MelneRia.MyWorkbookView
        wbView.Dock = DockStyle.Fill
        wbView.ExtraColor = System.Drawing.Color.LightSteelBlue
        wbView.FormulaBar = Nothing
        wbView.Name = "wbView"
        Me.Controls.Add(wbView)
        Me.AutoScaleMode = AutoScaleMode.None
        Me.ClientSize = New Size(800, 160)
        Me.FormBorderStyle = FormBorderStyle.SizableToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.Text = My.Resources.Resources.AllVersions
        Me.Name = "frmShowAllVersionsWBS"
        Me.ResumeLayout(False)
    End Sub

    Public Sub ShowGuid(Guid As String, UseTotalRow As Boolean)
        frmestimate.clBoq.ShowVersionsForGuid(Guid, UseTotalRow)

        If Visible = False Then Show(frmestimate)

        If FirstGuid Then
            ' The zoom copies the BoQ of the estimate; the window opens under the BoQ, as wide as
            ' it, and at most 300 high.
            wbView.ActiveWorksheetWindowInfo.Zoom = frmestimate.wbViewBoQ.ActiveWorksheetWindowInfo.Zoom
            Dim PosX, PosY, Width, Height As Integer
            wbView.GetCoordinatesOfActivecell(PosX, PosY, Width, Height, wbView.ActiveWorksheet.Cells(wbView.ActiveWorksheet.UsedRange.RowCount - 1, 0))
            Me.Height = Math.Min(300, Height + 60)
            Me.Width = frmestimate.wbViewBoQ.Width
            Me.Location = frmestimate.wbViewBoQ.PointToScreen(New Point(0, frmestimate.wbViewBoQ.Height - Me.Height))
            FirstGuid = False
        End If

        wbView.RangeSelection = wbView.ActiveWorksheet.Cells(0, 0)
        wbView.RangeSelection = wbView.ActiveWorksheet.Cells(wbView.ActiveWorksheet.UsedRange.RowCount - 1, 0).EntireRow
    End Sub

    Public Sub ClearData()
        frmestimate.clBoq.ClearData()
    End Sub
End Class
End Namespace
