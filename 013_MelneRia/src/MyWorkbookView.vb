' Adds clickable outline-level thumbnails to a SpreadsheetGear workbook view. A strip is cut from
' a stored bitmap according to the sheet zoom and the number of outline levels. Transparent panels
' are laid over the strip, one per level. A click on a panel shows that row outline level and
' raises MyShowLevelChanged. InitThumbnails must run first: it loads the source bitmap and sets
' the ThumbNails flag that every later Adapt/Add call checks. The overlay is then built by
' AddThumbNails and torn down by RemoveThumbNails, and ThumbNailsVisible records which of the two
' ran last.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports System.ComponentModel

Partial Public Class MyWorkbookView
    Inherits SpreadsheetGear.Windows.Forms.WorkbookView

    Private WithEvents BtnLevel1 As Panel
    Private WithEvents BtnLevel2 As Panel
    Private WithEvents BtnLevel3 As Panel
    Private WithEvents BtnLevel4 As Panel
    Private WithEvents BtnLevel5 As Panel
    Private WithEvents BtnLevel6 As Panel
    Private WithEvents BtnLevel7 As Panel
    Private WithEvents BtnLevel8 As Panel
    Private WithEvents PictureBox1 As PictureBox
    Private WithEvents PictureBox2 As PictureBox
    Private MyButton1 As Button
    ''' <summary>
    ''' Set by InitThumbnails and never cleared here; it enables the feature, while
    ''' ThumbNailsVisible tracks whether the overlay controls currently exist.
    ''' </summary>
    Private ThumbNails As Boolean = False
    Private ThumbNailsVisible As Boolean = False
    Private UnprotectWhenThumbNailClicked As Boolean = False
    ''' <summary>
    ''' Number of outline levels the strip shows; -1 means not yet known, and any value of 1 or less
    ''' makes AddThumbNails recount it from the active sheet.
    ''' </summary>
    Private VarLevels As Integer = -1
    ''' <summary>
    ''' Public so callers can set it while they change the displayed sheet, which stops
    ''' ActiveTabChanged from rebuilding thumbnails in the middle of that change.
    ''' </summary>
    Public AdaptDisplayReferenceBusy As Boolean = False
    Private DraggedObject As System.Windows.Forms.DataObject = Nothing
    Private DragAllowed As Boolean = False
    Private MouseRelativePosition As Point
    Private DdE As DragDropEffects = DragDropEffects.All
    Private ShiftPanel As New Panel()
    Private chkExtraWindow As New CheckBox()
    Private dragBoxFromMouseDown As Rectangle = Rectangle.Empty
    Private EditMode As Boolean = False
    Private ListMode As Boolean = False
    Private EditmodeInternal As Boolean = False
    Private myText As TextBox
    Private keyBackspaceWasPressed As Boolean = False
    Private myList As ValidationListBoxInfo
    Private myAutoList As ListBox
    Private myLabel As Label
    Private myPanel As Panel
    Private myToolTip As ToolTip
    Private myButton As Button
    Private FastAccessPosition As Integer
    Private ProposedFields As List(Of String)
    Private FastOpenDbases As List(Of String)
    Private RepaintBusy As Boolean = False
    Private HorizontalScroll As Boolean = False
    Private VerticalScroll As Boolean = False
    Private Behavior As New ViewBehavior()
    Private DoubleClicked As Boolean = False
    Private ListMouseClicked As Boolean = False
    Private DisableCheckEvents As Boolean = False
    Private SwitchedToNative As Boolean = False
    Private CancelEditByF2 As Boolean = False
    Private RefusedRange As IRange = Nothing
    Private ForeignWorkbook As IWorkbook() = Nothing
    Private StructuredListForm As StructuredListBox
    Private WithEvents MyAutolistTimer As New Timer()
    Private AutoFillDict As Dictionary(Of String, String)
    Private AutoSelectBusy As Boolean = False
    Private _DefaultValuesForColumns As Dictionary(Of Integer, String) = Nothing
    Private _QuantityFormulaColumnForEditOutsideUsingF2 As Integer = -1
    Private _VariablesForSetColumnForEditOutsideUsingF2 As Integer = -1
    Private _iMyWWMainform As LorsaTro.Common.IMyWWMainform
    Private _Bottomview As MyWorkbookView = Nothing
    Public AFterMouseUp As AfterMouseUpDelegate = Nothing
    Private Shared lastChange As DateTime
    Private WithEvents EditPicture As PictureBox
    Public EditEnabled As Boolean = False
    Private TheEntry As String = ""
    Private WriteEntry As Boolean = False
    Private WithEvents MyCancelEditTimer As New Timer()
    Private WithEvents MyCancelDragDropTimer As New Timer()
    Private WithEvents AutolistBackground1 As BackgroundWorker
    Private Shared dictChanges As New Dictionary(Of String, List(Of System.Drawing.Region))

    Public Event MyShowLevelChanged As MyShowLevelChangedEventHandler

    Public Sub New()
        MyBase.ExtraColor = Color.LightSteelBlue
        ' Reading Handle forces Windows Forms to create the control's window handle now rather
        ' than on first display.
        Dim viewHandle As IntPtr = MyBase.Handle
    End Sub

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property DefaultValesForColumns As Dictionary(Of Integer, String)
        Private Get
            Return _DefaultValuesForColumns
        End Get
        Set(value As Dictionary(Of Integer, String))
            _DefaultValuesForColumns = value
        End Set
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property QuantityFormulaColumnForEditOutsideUsingF2 As Integer
        Private Get
            Return _QuantityFormulaColumnForEditOutsideUsingF2
        End Get
        Set(value As Integer)
            _QuantityFormulaColumnForEditOutsideUsingF2 = value
        End Set
    End Property

    Public Sub InitThumbnails(UnprotectWhenThumbNailClicked As Boolean, Optional NrOfLevels As Integer = -1)
        ' Any overlay from an earlier call is disposed before the level count and source bitmap
        ' are replaced.
        RemoveThumbNails()
        VarLevels = NrOfLevels
        PictureBox1 = New PictureBox
        ' PictureBox1 is never added to Controls here; it only holds the full-size source image
        ' that AdjustLevelBitmap scales and crops.
        PictureBox1.Image = My.Resources.PictureBox1
        PictureBox1.Name = "PictureBox1"
        PictureBox1.Size = New System.Drawing.Size(400, 50)
        PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
        PictureBox1.TabIndex = 0
        PictureBox1.TabStop = False
        ThumbNails = True
        Me.UnprotectWhenThumbNailClicked = UnprotectWhenThumbNailClicked
    End Sub
    Private Sub BtnLevel1_Clicked()
        HandleThumbNailClick(1)
    End Sub
    Private Sub BtnLevel2_Clicked()
        HandleThumbNailClick(2)
    End Sub
    Private Sub BtnLevel3_Clicked()
        HandleThumbNailClick(3)
    End Sub
    Private Sub BtnLevel4_Clicked()
        HandleThumbNailClick(4)
    End Sub
    Private Sub BtnLevel5_Clicked()
        HandleThumbNailClick(5)
    End Sub
    Private Sub BtnLevel6_Clicked()
        HandleThumbNailClick(6)
    End Sub
    Private Sub BtnLevel7_Clicked()
        HandleThumbNailClick(7)
    End Sub
    Private Sub BtnLevel8_Clicked()
        HandleThumbNailClick(8)
    End Sub
    ''' <summary>
    ''' Outline changes need an unprotected sheet, so a protected sheet is briefly unprotected when
    ''' allowed; when not allowed, the thumbnails are removed instead of leaving buttons that cannot
    ''' work.
    ''' </summary>
    Private Sub HandleThumbNailClick(level As Integer)
        If Not Me.ActiveWorksheet.ProtectContents Then
            ' Shows rows down to the clicked level, passing 0 as the column argument.
            Me.ActiveWorksheet.Outline.ShowLevels(level, 0)
            RaiseEvent MyShowLevelChanged(Me, level)
        Else
            If UnprotectWhenThumbNailClicked Then
                Me.ActiveWorksheet.Unprotect("")
                Me.ActiveWorksheet.Outline.ShowLevels(level, 0)
                Me.ActiveWorksheet.Protect("")
                RaiseEvent MyShowLevelChanged(Me, level)
            Else
                RemoveThumbNails()
            End If
        End If
    End Sub
    ''' <summary>
    ''' The zoom is clamped to 10..400 and quartered to give a 2..100 percent scale, and the scaled
    ''' image is cut to the left levels/8 of its width. For example, a 800x100 source at zoom 100
    ''' gives factor 25 and a 200x25 image. With 3 levels the width is 200/8*3 = 75, so a 76x25 crop
    ''' is returned.
    ''' </summary>
    Private Function Zoom1LevelImage(ByRef SourceImage As Image, ZoomValue As Integer, levelsTodisplay As Integer) As Image
        ' The source image is treated as eight equal level columns, so the level count is held to
        ' 1..8 before the crop width is computed.
        If levelsTodisplay < 1 Then levelsTodisplay = 1
        If levelsTodisplay > 8 Then levelsTodisplay = 8

        Dim myZoomFactor As Integer = ZoomValue
        If myZoomFactor < 10 Then myZoomFactor = 10
        If myZoomFactor > 400 Then myZoomFactor = 400
        ' Assigning the Double result of / back to an Integer rounds it, so zoom 10 gives 2 (2.5
        ' rounds to even) and 400 gives 100.
        myZoomFactor = myZoomFactor / 4

        Dim SizeOf1Column As Size
        SizeOf1Column.Width = ((SourceImage.Width * myZoomFactor) / 100)
        SizeOf1Column.Height = ((SourceImage.Height * myZoomFactor) / 100)
        Dim MyResizedImage As New Bitmap(SourceImage, SizeOf1Column)

        Dim MyWidth As Integer
        MyWidth = SizeOf1Column.Width / 8 * levelsTodisplay
        ' One extra pixel is added to the width so the right edge of the last level column is not
        ' cut off.
        Dim cropRect As New Rectangle(0, 0, MyWidth + 1, SizeOf1Column.Height)
        Dim CroppedImage As New Bitmap(cropRect.Width, cropRect.Height)
        Using g As Graphics = Graphics.FromImage(CroppedImage)
            g.DrawImage(MyResizedImage, New Rectangle(0, 0, cropRect.Width, cropRect.Height),
                        cropRect, GraphicsUnit.Pixel)
        End Using
        ' Only the intermediate scaled bitmap is disposed; the cropped bitmap is handed to the
        ' caller, and RemoveThumbNails later disposes it through PictureBox2.Image.
        MyResizedImage.Dispose()
        Return CroppedImage
    End Function
    ''' <summary>
    ''' Sizes the picture box to the cropped image and then lays the level panels over PictureBox2,
    ''' so callers pass PictureBox2 as the target.
    ''' </summary>
    Private Sub AdjustLevelBitmap(ZoomFactor As Integer, ByRef PictureBoxToAssignTo As PictureBox, SourceImage As Image)

        Dim MyNewImage As Image = Me.Zoom1LevelImage(SourceImage, ZoomFactor, VarLevels)

        PictureBoxToAssignTo.Size = MyNewImage.Size
        PictureBoxToAssignTo.Image = MyNewImage

        ' Only the first VarLevels panels get a parent and therefore appear; the rest stay created
        ' but parentless and invisible.
        If VarLevels >= 1 Then SetPositionOfBtn(BtnLevel1, 0, PictureBox2, VarLevels)
        If VarLevels >= 2 Then SetPositionOfBtn(BtnLevel2, 1, PictureBox2, VarLevels)
        If VarLevels >= 3 Then SetPositionOfBtn(BtnLevel3, 2, PictureBox2, VarLevels)
        If VarLevels >= 4 Then SetPositionOfBtn(BtnLevel4, 3, PictureBox2, VarLevels)
        If VarLevels >= 5 Then SetPositionOfBtn(BtnLevel5, 4, PictureBox2, VarLevels)
        If VarLevels >= 6 Then SetPositionOfBtn(BtnLevel6, 5, PictureBox2, VarLevels)
        If VarLevels >= 7 Then SetPositionOfBtn(BtnLevel7, 6, PictureBox2, VarLevels)
        If VarLevels >= 8 Then SetPositionOfBtn(BtnLevel8, 7, PictureBox2, VarLevels)

    End Sub
    ''' <summary>
    ''' The picture width is split evenly among the levels. For example, width 76 with 3 levels
    ''' gives 76/3 = 25.33, stored as 25, so the panels start at x = 0, 25 and 50.
    ''' </summary>
    Private Sub SetPositionOfBtn(ByRef ButtonLevel As Panel, Position As Integer, PictureToPlaceAbove As PictureBox, LevelToDisplay As Integer)
        Dim ButtonWidth As Integer
        ButtonWidth = PictureToPlaceAbove.Width / (LevelToDisplay)
        ButtonLevel.BackColor = Color.Transparent
        ' With the picture box as parent, the transparent panel shows the bitmap beneath it while
        ' still taking the click.
        ButtonLevel.Parent = PictureToPlaceAbove
        ButtonLevel.Top = 0
        ButtonLevel.Left = Position * ButtonWidth
        ButtonLevel.Width = ButtonWidth
        ButtonLevel.Height = PictureToPlaceAbove.Height
        ButtonLevel.BringToFront()
    End Sub
    Private Sub MyWorkbookView_ActiveTabChanged(sender As Object, e As ActiveTabChangedEventArgs) Handles MyBase.ActiveTabChanged
        If Not AdaptDisplayReferenceBusy Then
            AdaptThumbNails()
        End If
    End Sub
    ''' <summary>
    ''' The thumbnails appear only when the sheet shows its outline but hides row and column
    ''' headings; every other combination removes them.
    ''' </summary>
    Public Sub AdaptThumbNails()
        If ThumbNails Then
            If Me.ActiveWorksheet.WindowInfo.DisplayOutline AndAlso Not Me.ActiveWorksheet.WindowInfo.DisplayHeadings Then
                AddThumbNails()
            Else
                RemoveThumbNails()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilding is the only way the strip picks up a new zoom, because Zoom1LevelImage reads the
    ''' zoom only while the overlay is being built.
    ''' </summary>
    Public Sub ZoomThumbNails()
        If ThumbNailsVisible Then
            RemoveThumbNails()
            AddThumbNails()
        End If
    End Sub
    ''' <summary>
    ''' When the sheet's deepest outline level differs from VarLevels, the old overlay is dropped.
    ''' AdaptThumbNails then rebuilds it if the display settings allow, and ZoomThumbNails rebuilds
    ''' it once more at the current zoom.
    ''' </summary>
    Public Sub AdaptThumbNailLevel(worksheet As IWorksheet)
        If ThumbNails Then
            Dim MaxLevel As Integer
            MaxLevel = GetMaxLevel(worksheet)
            If VarLevels <> MaxLevel Then
                VarLevels = MaxLevel
                If ThumbNailsVisible Then RemoveThumbNails()
            End If
            AdaptThumbNails()
            ZoomThumbNails()
        End If
    End Sub
    ''' <summary>
    ''' Only raises the level count and never lowers it; the overlay is rebuilt only if it is
    ''' currently shown.
    ''' </summary>
    Public Sub EnsureThumbNailLevel(Level As Integer)
        If Level > VarLevels Then
            VarLevels = Level
            If ThumbNailsVisible Then
                RemoveThumbNails()
                AddThumbNails()
            End If
        End If
    End Sub
    Public Sub RemoveThumbNails()
        ' Guarded by the visible flag, so calling this before any overlay exists, or twice in a
        ' row, does nothing.
        If ThumbNailsVisible Then
            ' Handlers are detached before the panels are disposed so that no click is routed to a
            ' disposed panel.
            RemoveHandler BtnLevel1.Click, AddressOf BtnLevel1_Clicked
            RemoveHandler BtnLevel2.Click, AddressOf BtnLevel2_Clicked
            RemoveHandler BtnLevel3.Click, AddressOf BtnLevel3_Clicked
            RemoveHandler BtnLevel4.Click, AddressOf BtnLevel4_Clicked
            RemoveHandler BtnLevel5.Click, AddressOf BtnLevel5_Clicked
            RemoveHandler BtnLevel6.Click, AddressOf BtnLevel6_Clicked
            RemoveHandler BtnLevel7.Click, AddressOf BtnLevel7_Clicked
            RemoveHandler BtnLevel8.Click, AddressOf BtnLevel8_Clicked
            BtnLevel1.Dispose()
            BtnLevel2.Dispose()
            BtnLevel3.Dispose()
            BtnLevel4.Dispose()
            BtnLevel5.Dispose()
            BtnLevel6.Dispose()
            BtnLevel7.Dispose()
            BtnLevel8.Dispose()
            Me.Controls.Remove(PictureBox2)
            If PictureBox2.Image IsNot Nothing Then PictureBox2.Image.Dispose()
            PictureBox2.Dispose()
            ThumbNailsVisible = False
        End If
    End Sub
    ''' <summary>
    ''' Returns 0 when no used row carries an outline level, which keeps AddThumbNails from building
    ''' anything.
    ''' </summary>
    Private Function GetMaxLevel(worksheet As IWorksheet) As Integer
        Dim MaxLevel As Integer = 0
        For Each rw As IRange In worksheet.UsedRange.Rows
            If rw.OutlineLevel > MaxLevel Then MaxLevel = rw.OutlineLevel
        Next
        Return MaxLevel
    End Function
    Private Sub AddThumbNails()
        Dim MaxLevel As Integer = -1

        If Not ThumbNailsVisible Then
            ' A level count of 1 or less is treated as unknown and recounted from the active
            ' sheet.
            If VarLevels <= 1 Then MaxLevel = GetMaxLevel(Me.ActiveWorksheet)
            If VarLevels <= 1 Then
                VarLevels = MaxLevel
            End If
            ' With a single level there is nothing to switch between, so no overlay is built and
            ' ThumbNailsVisible stays False.
            If VarLevels > 1 Then
                BtnLevel1 = New Panel
                BtnLevel2 = New Panel
                BtnLevel3 = New Panel
                BtnLevel4 = New Panel
                BtnLevel5 = New Panel
                BtnLevel6 = New Panel
                BtnLevel7 = New Panel
                BtnLevel8 = New Panel
                ' All eight panels always get handlers, which matches RemoveThumbNails detaching
                ' and disposing all eight unconditionally.
                AddHandler BtnLevel1.Click, AddressOf BtnLevel1_Clicked
                AddHandler BtnLevel2.Click, AddressOf BtnLevel2_Clicked
                AddHandler BtnLevel3.Click, AddressOf BtnLevel3_Clicked
                AddHandler BtnLevel4.Click, AddressOf BtnLevel4_Clicked
                AddHandler BtnLevel5.Click, AddressOf BtnLevel5_Clicked
                AddHandler BtnLevel6.Click, AddressOf BtnLevel6_Clicked
                AddHandler BtnLevel7.Click, AddressOf BtnLevel7_Clicked
                AddHandler BtnLevel8.Click, AddressOf BtnLevel8_Clicked
                PictureBox2 = New PictureBox
                PictureBox2.SizeMode = PictureBoxSizeMode.StretchImage
                PictureBox2.Location = New System.Drawing.Point(3, 3)
                ' PictureBox1 must already hold its image, which means InitThumbnails has to have
                ' run before this point.
                AdjustLevelBitmap(Me.ActiveWorksheet.WindowInfo.Zoom, PictureBox2, PictureBox1.Image)
                Me.Controls.Add(PictureBox2)
                ThumbNailsVisible = True
            End If
        End If
    End Sub

End Class
