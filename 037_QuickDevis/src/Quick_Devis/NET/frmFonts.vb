' Lets the user edit font, alignment and colour styles on a small preview grid in WorkbookView1,
' then push them to the estimate's bill of quantities or to an overhead sheet. The mode is fixed
' by whether OvhSheet is passed. Without it, zero-based rows 1 to 8 of column B show outline
' levels and rows 10, 12 and 14 show basic, subtotal and main-total samples, loaded from a
' BoQTaskImage decoded from the estimate; with it, rows 1 to 8 copy formatting from row 0, columns
' 245 to 252 of that sheet. Ribbon buttons and combos write to the selected range, while the
' Enable* methods set those controls from a range without writing back, using AdaptRibbonBusy to
' mute the change handlers. Column A holds check boxes linked to their own row's cell, and Apply
' reads those cells to decide which style groups are applied; code that writes cells unprotects
' the sheet first and protects it again afterwards.
Imports Ixdaza.CommonApi.BlobManagement
Imports QDAPI
Imports QDAPI.BlobManager
Imports MelneRia
Imports MelneRia.clHelp
Imports QDVCommon = Qdv.Common

Namespace Quick_Devis.NET
Partial Public Class frmFonts
    Inherits Form
    ''' <summary>
    ''' Style buffer indexed by preview sheet row (1-8 levels, then 10, 12 and 14), replaced by
    ''' FillFontImage when the estimate holds a stored image and handed to clBoq.ApplyFonts by
    ''' CheckCross.
    ''' </summary>
    Friend FontImage As New BoQTaskImage
    ''' <summary>
    ''' Passed unchanged to every clBoq.ApplyFonts call in CheckCross.
    ''' </summary>
    Friend MinutesMode As Boolean
    ''' <summary>
    ''' Set while the Enable* methods adjust controls, so the PressedChanged and
    ''' SelectedIndexChanged handlers skip writing those programmatic changes back to the sheet.
    ''' </summary>
    Private AdaptRibbonBusy As Boolean = False
    Private boq As clBoq
    Private overhead As clOverhead
    Private matchingEstimate As QDAPI.Estimate
    ''' <summary>
    ''' Active worksheet of WorkbookView1, the preview grid that the formatting and label code reads
    ''' and writes.
    ''' </summary>
    Private wsheet As SpreadsheetGear.IWorksheet

    ''' <summary>
    ''' When set, the form runs in overhead mode; when Nothing, in bill-of-quantities mode. Most
    ''' methods branch on this.
    ''' </summary>
    Private OvhSheet As SpreadsheetGear.IWorksheet
    ''' <summary>
    ''' Order matters: the font image is prepared before InitWorkbook copies it onto the grid, and
    ''' the selection handler is attached only after B2 is selected, so that initial selection does
    ''' not run it.
    ''' </summary>
    Public Sub New(frmEstimate As frmEstimate, Optional OvhSheet As SpreadsheetGear.IWorksheet = Nothing)
        MyBase.New()
        Me.frmEstimate = frmEstimate
        Me.OvhSheet = OvhSheet

        boq = frmEstimate.clBoq
        overhead = frmEstimate.clOverhead


        InitializeComponent()

        WorkbookView1.BackgroundCalculation = False
        WorkbookView1.ContextMenuStrip = Nothing

        matchingEstimate = frmEstimate.MatchingEstimate
        wsheet = WorkbookView1.ActiveWorksheet

        PopulateFontOptions()
        If OvhSheet Is Nothing Then
            ' FontImage is replaced only when FillFontImage decodes a non-empty stored image;
            ' otherwise InitWorkbook reads this default one.
            FontImage.SetSize(15)
            FillFontImage()
        End If
        InitWorkbook()
        ' Cells is zero-based, so (1, 1) selects B2, the first level sample.
        WorkbookView1.RangeSelection = wsheet.Cells(1, 1)
        AddHandler WorkbookView1.RangeSelectionChanged, AddressOf WorkbookView1_RangeSelectionChanged
    End Sub

    ''' <summary>
    ''' Syncs the four style toggles to range's font without changing the sheet; range must be
    ''' supplied when enable is True. All four are disabled and released first, so passing False
    ''' leaves them released and greyed.
    ''' </summary>
    Friend Sub EnableFont(enable As Boolean, Optional range As SpreadsheetGear.IRange = Nothing)
        AdaptRibbonBusy = True
        btnBold1.Enabled = False
        btnItalic1.Enabled = False
        btnUnderline1.Enabled = False
        btnStrikeout1.Enabled = False
        btnBold1.Pressed = False
        btnItalic1.Pressed = False
        btnUnderline1.Pressed = False
        btnStrikeout1.Pressed = False
        If enable Then
            btnBold1.Enabled = True
            btnItalic1.Enabled = True
            btnUnderline1.Enabled = True
            btnStrikeout1.Enabled = True
            If range.Font.Bold Then btnBold1.Pressed = True Else btnBold1.Pressed = False
            If range.Font.Italic Then btnItalic1.Pressed = True Else btnItalic1.Pressed = False
            If range.Font.Strikethrough Then btnStrikeout1.Pressed = True Else btnStrikeout1.Pressed = False
            ' The underline toggle is pressed only when the style equals 1; any other underline
            ' style shows it released.
            If range.Font.Underline = 1 Then btnUnderline1.Pressed = True Else btnUnderline1.Pressed = False
        End If
        AdaptRibbonBusy = False
    End Sub

    ''' <summary>
    ''' When enable is True, selects the family whose name matches FontName and the size entry equal
    ''' to FontSize; if none matches, the previous selection stays. For example FontSize 11 selects
    ''' "11", while 20 matches nothing since the list holds 6 to 18.
    ''' </summary>
    Friend Sub EnableFontName(enable As Boolean, Optional FontName As String = "Calibri", Optional FontSize As Integer = 11)
        AdaptRibbonBusy = True
        ' Clearing the selection here can raise SelectedIndexChanged, but the busy flag makes
        ' those handlers return early.
        If Not enable Then
            cmbFontFamily1.SelectedItem = Nothing
            cmbFontSize1.SelectedItem = Nothing
        End If
        cmbFontFamily1.Enabled = enable
        If enable Then
            For Each Font As Drawing.FontFamily In cmbFontFamily1.Items
                If Font.Name = FontName Then
                    cmbFontFamily1.SelectedItem = Font
                End If
            Next
        End If
        cmbFontSize1.Enabled = enable
        If enable Then
            For Each Font As String In cmbFontSize1.Items
                ' Size entries are strings, so each is converted to a number before comparing.
                If CDbl(Font) = FontSize Then cmbFontSize1.SelectedItem = Font
            Next
        End If
        AdaptRibbonBusy = False
    End Sub

    ''' <summary>
    ''' Nothing for columnAlign means the enumeration's default value; a value matching no Case
    ''' leaves all four buttons released.
    ''' </summary>
    Friend Sub EnableHalign(enable As Boolean, Optional columnAlign As Ixdaza.CommonApi.ColumnHalign = Nothing)
        AdaptRibbonBusy = True
        btnJustifyLeft1.Enabled = enable
        btnJustifyRight1.Enabled = enable
        btnJustifyCenter1.Enabled = enable
        btnJustifyFull1.Enabled = enable
        btnJustifyLeft1.Pressed = False
        btnJustifyRight1.Pressed = False
        btnJustifyCenter1.Pressed = False
        btnJustifyFull1.Pressed = False
        If enable Then
            Select Case columnAlign
                Case Ixdaza.CommonApi.ColumnHalign.LeftAlign
                    btnJustifyLeft1.Pressed = True
                Case Ixdaza.CommonApi.ColumnHalign.RightAlign
                    btnJustifyRight1.Pressed = True
                Case Ixdaza.CommonApi.ColumnHalign.CenterAlign
                    btnJustifyCenter1.Pressed = True
                Case Ixdaza.CommonApi.ColumnHalign.JustifyAlign
                    btnJustifyFull1.Pressed = True
            End Select
        End If
        AdaptRibbonBusy = False

    End Sub

    Friend Sub EnableBackgroundColor(enable As Boolean)
        btnBackground1.Enabled = enable
    End Sub

    Friend Sub EnableForegroundColor(enable As Boolean)
        btnForeground1.Enabled = enable
    End Sub

    ''' <summary>
    ''' Fills the size list with the thirteen entries "6" to "18"; the font family list is not
    ''' filled here.
    ''' </summary>
    Private Sub PopulateFontOptions()


        cmbFontFamily1.Update()
        Dim lstFSizes As New List(Of String)
        For i As Integer = 6 To 18
            ' The Integer is converted to String on Add, so the combo holds text such as "6".
            lstFSizes.Add(i)


        Next
        cmbFontSize1.Items.AddRange(lstFSizes.ToArray)
    End Sub


    ''' <summary>
    ''' Applies the toggled style to the whole selected range, chosen by the button's Tag; an
    ''' unknown tag changes nothing. Protection is restored in Finally even if the write fails.
    ''' </summary>
    Private Sub btnBIU_Activate(sender As Object, e As EventArgs) Handles btnBold1.PressedChanged, btnItalic1.PressedChanged, btnUnderline1.PressedChanged, btnStrikeout1.PressedChanged
        If AdaptRibbonBusy Then Exit Sub
        Dim ctrl As Elegant.Ui.ToggleButton = CType(sender, Elegant.Ui.ToggleButton)

        Dim range As SpreadsheetGear.IRange = WorkbookView1.RangeSelection
        Dim pressedValue As Boolean = ctrl.Pressed

        Try
            wsheet.Unprotect("")
            Select Case ctrl.Tag
                Case "Bold"
                    range.Font.Bold = pressedValue
                Case "Italic"
                    range.Font.Italic = pressedValue
                Case "Strikeout"
                    range.Font.Strikethrough = pressedValue
                Case "Underline"
                    ' Underline toggles only between single and none; any other underline style on
                    ' the range is overwritten.
                    If pressedValue Then range.Font.Underline = SpreadsheetGear.UnderlineStyle.Single Else range.Font.Underline = SpreadsheetGear.UnderlineStyle.None
            End Select
        Catch ex As Exception
            MyError(ex, True)
        Finally
            wsheet.Protect("")
        End Try
    End Sub
    ''' <summary>
    ''' Acts only when a button becomes pressed, so releasing the current one leaves the cells'
    ''' alignment as it is. Releasing the other three keeps them mutually exclusive, and the
    ''' PressedChanged events this raises return at the Pressed check.
    ''' </summary>
    Private Sub btnJustify_Activate(sender As Object, e As EventArgs) Handles btnJustifyLeft1.PressedChanged, btnJustifyCenter1.PressedChanged, btnJustifyRight1.PressedChanged, btnJustifyFull1.PressedChanged
        If AdaptRibbonBusy Then Exit Sub
        Dim ctrl As Elegant.Ui.ToggleButton = CType(sender, Elegant.Ui.ToggleButton)

        Dim range As SpreadsheetGear.IRange = WorkbookView1.RangeSelection
        If ctrl.Pressed Then
            Try
                wsheet.Unprotect("")
                Select Case ctrl.Tag
                    Case "JustifyLeft"
                        btnJustifyRight1.Pressed = False
                        btnJustifyCenter1.Pressed = False
                        btnJustifyFull1.Pressed = False
                        range.HorizontalAlignment = SpreadsheetGear.HAlign.Left
                    Case "JustifyRight"
                        btnJustifyLeft1.Pressed = False
                        btnJustifyCenter1.Pressed = False
                        btnJustifyFull1.Pressed = False
                        range.HorizontalAlignment = SpreadsheetGear.HAlign.Right
                    Case "JustifyCenter"
                        btnJustifyLeft1.Pressed = False
                        btnJustifyRight1.Pressed = False
                        btnJustifyFull1.Pressed = False
                        range.HorizontalAlignment = SpreadsheetGear.HAlign.Center
                    ' The Tag "JustifyFill" maps to HAlign.Fill.
                    Case "JustifyFill"
                        btnJustifyLeft1.Pressed = False
                        btnJustifyRight1.Pressed = False
                        btnJustifyCenter1.Pressed = False
                        range.HorizontalAlignment = SpreadsheetGear.HAlign.Fill
                End Select
            Catch ex As Exception
                MyError(ex, True)
            Finally
                wsheet.Protect("")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes the chosen family's name to every cell of the selection.
    ''' </summary>
    Private Sub cmbFontFamily1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFontFamily1.SelectedIndexChanged
        If AdaptRibbonBusy Then Exit Sub
        Try
            wsheet.Unprotect("")

            Dim range As SpreadsheetGear.IRange = WorkbookView1.RangeSelection
            Dim familyName As String = CType(cmbFontFamily1.SelectedItem, Drawing.FontFamily).Name
            range.Font.Name = familyName
        Catch ex As Exception
            MyError(ex, True)
        Finally
            wsheet.Protect("")
        End Try
    End Sub
    ''' <summary>
    ''' A size change alters row heights, so ResizeHeight moves the check boxes to match.
    ''' </summary>
    Private Sub cmbFontSize1_SelectedItemChanged(sender As Object, e As EventArgs) Handles cmbFontSize1.SelectedIndexChanged
        If AdaptRibbonBusy Then Exit Sub
        Try
            wsheet.Unprotect("")
            Dim Size As Integer = CInt(cmbFontSize1.SelectedItem)
            Dim range As SpreadsheetGear.IRange = WorkbookView1.RangeSelection
            range.Font.Size = Size

            Dim row As Integer = range.Row
            ResizeHeight()
        Catch ex As Exception
            MyError(ex, True)
        Finally
            wsheet.Protect("")
        End Try
    End Sub

    ''' <summary>
    ''' Offers the estimate's saved custom colours only when more than one is stored and starts the
    ''' dialog at the active cell's fill. On OK it saves the dialog's custom colours back to the
    ''' estimate before filling the whole selection; on Cancel nothing changes, though Finally still
    ''' calls Protect.
    ''' </summary>
    Private Sub btnBackground1_Click(sender As Object, e As EventArgs) Handles btnBackground1.Click
        Try
            Dim CustomColor() As Drawing.Color
            CustomColor = frmEstimate.GetCustomColorBackground
            If CustomColor.Count > 1 Then ColorDialog1.CustomColors = CustomColor
            ColorDialog1.Color = SpreadsheetGear.Drawing.Color.GetDrawingColor(WorkbookView1.ActiveCell.Interior.Color)
            If ColorDialog1.ShowDialog() = DialogResult.OK Then
                Dim selectedColor As Drawing.Color = ColorDialog1.Color
                CustomColor = ColorDialog1.CustomColors
                ColorDialog1.Dispose()
                frmEstimate.SetCustomColorBackground(CustomColor)
                wsheet.Unprotect("")
                WorkbookView1.RangeSelection.Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(selectedColor)
            End If
        Catch ex As Exception
            MyError(ex, True)
        Finally
            wsheet.Protect("")
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the background button, but reads and writes the font colour and the estimate's
    ''' foreground custom colours.
    ''' </summary>
    Private Sub btnForeground_Activate(sender As Object, e As EventArgs) Handles btnForeground1.Click
        Try
            Dim CustomColor() As Drawing.Color
            CustomColor = frmEstimate.GetCustomColorForeground
            If CustomColor.Count > 1 Then ColorDialog1.CustomColors = CustomColor
            ColorDialog1.Color = SpreadsheetGear.Drawing.Color.GetDrawingColor(WorkbookView1.ActiveCell.Font.Color)
            If ColorDialog1.ShowDialog = DialogResult.OK Then
                Dim selectedColor As Drawing.Color = ColorDialog1.Color
                CustomColor = ColorDialog1.CustomColors
                ColorDialog1.Dispose()
                frmEstimate.SetCustomColorForeground(CustomColor)
                wsheet.Unprotect("")
                WorkbookView1.RangeSelection.Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(selectedColor)
            End If
        Catch ex As Exception
            MyError(ex, True)
        Finally
            wsheet.Protect("")
        End Try
    End Sub

    ''' <summary>
    ''' Decodes the estimate's stored BoQFonts string into FontImage; an empty result or any
    ''' exception leaves the constructor's default image in place, with no message shown.
    ''' </summary>
    Private Sub FillFontImage()
        Try
            Dim ba As Byte() = QDAPI.BlobManager.StrToByteArray(frmEstimate.BoQFonts)
            If ba.Length > 0 Then FontImage = QDAPI.BlobManager.GetBoqTaskImage(ba)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub InitWorkbook()
        wsheet.Unprotect("")
        If OvhSheet Is Nothing Then

            For I As Integer = 0 To 14
                Select Case I
                    Case 0, 9, 11, 13
                        Continue For
                End Select
                wsheet.Cells(I, 1).Font.Bold = FontImage.BoQTaskBuffer(I).FontBold
                wsheet.Cells(I, 1).Font.Italic = FontImage.BoQTaskBuffer(I).FontItalic
                wsheet.Cells(I, 1).Font.Strikethrough = FontImage.BoQTaskBuffer(I).FontStrikeThrough
                wsheet.Cells(I, 1).Font.Underline = IIf(FontImage.BoQTaskBuffer(I).FontUnderlined, SpreadsheetGear.UnderlineStyle.Single, SpreadsheetGear.UnderlineStyle.None)
                wsheet.Cells(I, 1).Font.Name = FontImage.BoQTaskBuffer(I).FontName
                wsheet.Cells(I, 1).Font.Size = FontImage.BoQTaskBuffer(I).FontSize
                wsheet.Cells(I, 1).HorizontalAlignment = FontImage.BoQTaskBuffer(I).Halign
                wsheet.Cells(I, 1).Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(FontImage.BoQTaskBuffer(I).ForeColor)
                wsheet.Cells(I, 1).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(FontImage.BoQTaskBuffer(I).BackColor)
            Next
        Else
            For I As Integer = 1 To 8
                ' Only columns whose text is "Configured" or "Active" are copied; others keep the
                ' grid's own formatting. Background colour is not copied in this mode.
                If OvhSheet.Cells(0, 244 + I).Text = "Configured" OrElse OvhSheet.Cells(0, 244 + I).Text = "Active" Then
                    wsheet.Cells(I, 1).Font.Bold = OvhSheet.Cells(0, 244 + I).Font.Bold
                    wsheet.Cells(I, 1).Font.Italic = OvhSheet.Cells(0, 244 + I).Font.Italic
                    wsheet.Cells(I, 1).Font.Strikethrough = OvhSheet.Cells(0, 244 + I).Font.Strikethrough
                    wsheet.Cells(I, 1).Font.Underline = OvhSheet.Cells(0, 244 + I).Font.Underline
                    wsheet.Cells(I, 1).Font.Name = OvhSheet.Cells(0, 244 + I).Font.Name
                    wsheet.Cells(I, 1).Font.Size = OvhSheet.Cells(0, 244 + I).Font.Size
                    wsheet.Cells(I, 1).HorizontalAlignment = OvhSheet.Cells(0, 244 + I).HorizontalAlignment
                    wsheet.Cells(I, 1).Font.Color = OvhSheet.Cells(0, 244 + I).Font.Color
                End If
            Next
        End If
        wsheet.Protect("")
    End Sub

    ''' <summary>
    ''' GetFontsFromSheet runs before the dialog result is set and the form closes.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        GetFontsFromSheet()

        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Setting chkMinutes from the estimate raises its CheckedChanged handler when the value
    ''' differs, which relabels rows and enables Apply. The selection handler is then called
    ''' directly with Nothing arguments, because it was not attached when the constructor selected
    ''' B2.
    ''' </summary>
    Private Sub frmFonts_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Localize()

            ApplyCheckBox()

            If OvhSheet Is Nothing Then chkMinutes.Checked = frmEstimate.BoQFontsMinuteMode

            WorkbookView1_RangeSelectionChanged(Nothing, Nothing)
        Catch ex As Exception
            MyError(ex, True)
        End Try

    End Sub


    ''' <summary>
    ''' Writes row labels into the preview. BoQ mode labels rows 1 to 8 as levels 0 to 7, so row 1
    ''' shows level 0; overhead mode labels them 1 to 8 with the branches-only suffix.
    ''' </summary>
    Private Sub Localize()
        wsheet.Unprotect("")
        For I As Integer = 1 To 8
            If OvhSheet Is Nothing Then
                wsheet.Cells(I, 1).Value = String.Format(My.Resources.Resources.Fonts_TextLevel, I - 1)
            Else
                wsheet.Cells(I, 1).Value = String.Format(My.Resources.Resources.Fonts_TextLevel, I) & " " & My.Resources.Resources.BranchesOnly
            End If
        Next

        If OvhSheet Is Nothing Then
            wsheet.Cells(0, 0).Value = My.Resources.Resources.Fonts_Description
            wsheet.Cells(9, 0).Value = My.Resources.Resources.Fonts_Basic
            wsheet.Cells(11, 0).Value = My.Resources.Resources.Fonts_SubTotal
            wsheet.Cells(13, 0).Value = My.Resources.Resources.Fonts_MainTotal
            wsheet.Cells(10, 1).Value = My.Resources.Resources.Fonts_TextBasic
            wsheet.Cells(12, 1).Value = My.Resources.Resources.Fonts_TextSubTotal
            wsheet.Cells(14, 1).Value = My.Resources.Resources.Fonts_TextMainTotal
            ' The visible area covers 15 rows, matching zero-based rows 0 to 14.
            WorkbookView1.DisplayReference = "Sheet1!A1:B15"
        Else
            wsheet.Cells(0, 0).Value = My.Resources.Resources.Fonts_IDName
            ' Overwrites the level 8 label written by the loop above, so row 8 shows the leaves
            ' text instead.
            wsheet.Cells(8, 1).Value = My.Resources.Resources.Fonts_TextLeaves
            ' Only rows 0 to 8 are shown in overhead mode.
            WorkbookView1.DisplayReference = "Sheet1!A1:B9"
            Panel1.Visible = False
            lblActiveFonts.Visible = True
            lblActiveFonts.Location = Panel1.Location
        End If
        wsheet.Protect("")
    End Sub
    ''' <summary>
    ''' Adds one check box form control per styled row in column A, spanning 10% to 90% of the
    ''' column's width and 20% to 90% down the row. BoQ mode makes eleven (rows 1-8, 10, 12 and 14)
    ''' and overhead mode eight. The view lock is held while shapes are added and is released in
    ''' Finally.
    ''' </summary>
    Private Sub ApplyCheckBox()
        wsheet.Unprotect("")
        WorkbookView1.GetLock()
        Try

            Dim wsInfo As SpreadsheetGear.IWorksheetWindowInfo = wsheet.WindowInfo
            Dim boxLeft As Double = wsInfo.ColumnToPoints(0.1)
            Dim boxTop As Double
            Dim boxRight As Double = wsInfo.ColumnToPoints(0.9)
            Dim boxBottom As Double
            Dim boxWidth As Double
            Dim boxHeight As Double
            Dim formControl As SpreadsheetGear.Shapes.IShape
            Dim nrows As Integer = If(OvhSheet Is Nothing, 14, 8)


            For I As Integer = 1 To nrows
                Select Case I
                    Case 9, 11, 13 'Typically must bijection as above. We want to exclude lines with
                        Continue For
                End Select
                boxTop = wsInfo.RowToPoints(I + 0.2)
                boxBottom = wsInfo.RowToPoints(I + 0.9)

                boxWidth = boxRight - boxLeft
                boxHeight = boxBottom - boxTop

                formControl = wsheet.Shapes.AddFormControl(SpreadsheetGear.Shapes.FormControlType.CheckBox, boxLeft, boxTop, boxWidth, boxHeight)

                ' Str puts a leading space before positive numbers, so names look like " 3".
                formControl.Name = Str(I)
                formControl.Fill.Transparency = 0
                formControl.Fill.ForeColor.RGB = SpreadsheetGear.Colors.White
                formControl.Fill.Solid()
                ' Links each box to column A of its own row; the address is one-based, so row 10
                ' links to A11, which is Cells(10, 0). CheckCross and ShapeAction read that cell
                ' for "True".
                formControl.ControlFormat.LinkedCell = "A" & Trim(Val(I + 1))

                ' In BoQ mode the subtotal and main-total rows start ticked; in overhead mode,
                ' rows whose source column says "Active" start ticked and enable Apply.
                If OvhSheet Is Nothing Then
                    If I = 12 OrElse I = 14 Then
                        wsheet.Cells(I, 0).Value = "True"
                    End If
                Else
                    If OvhSheet.Cells(0, 244 + I).Text = "Active" Then
                        wsheet.Cells(I, 0).Value = "True"
                        btnApply.Enabled = True
                    End If
                End If
            Next
        Finally
            wsheet.Protect("")
            WorkbookView1.ReleaseLock()
        End Try
    End Sub
    ''' <summary>
    ''' Moves each check box to span 15% to 95% of its row after row heights change. Shapes are
    ''' taken by index in the same row order ApplyCheckBox created them, so shape 0 is row 1 and, in
    ''' BoQ mode, shape 8 is row 10; the mapping holds only while the sheet's shapes are exactly
    ''' these, in creation order.
    ''' </summary>
    Private Sub ResizeHeight()
        Dim shpidx As Integer
        Dim wsInfo As SpreadsheetGear.IWorksheetWindowInfo = wsheet.WindowInfo

        Dim rowTop As Double
        Dim rowHeight As Double
        Dim nrows As Integer = If(OvhSheet Is Nothing, 14, 8)
        For I As Integer = 1 To nrows
            Select Case I
                Case 9, 11, 13 'Typically must bijection as above. We want to exclude lines with
                    Continue For
            End Select
            rowTop = wsInfo.RowToPoints(I + 0.15)
            rowHeight = wsInfo.RowToPoints(I + 0.95) - rowTop


            Dim shp As SpreadsheetGear.Shapes.IShape = wsheet.Shapes(shpidx)
            shp.Top = rowTop
            shp.Height = rowHeight

            shpidx += 1
        Next
    End Sub

    ''' <summary>
    ''' Reads formatting back via GetFontsFromSheet, then maps ticked boxes to font groups: rows 1-8
    ''' give levels (row minus one in BoQ mode, the row itself in overhead mode), row 10 the basic
    ''' rows, and rows 12 and 14 the totals. For example, ticking rows 2 and 5 in BoQ mode passes
    ''' levels 1 and 4.
    ''' </summary>
    Private Sub CheckCross()
        Dim boolTask As Boolean = False
        Dim boolDescr As Boolean = False
        Dim boolTotals As Boolean = False

        GetFontsFromSheet()
        Dim ListLevel = New List(Of Integer)

        For I As Integer = 1 To 14
            Select Case I
                ' Label rows carry no box, so this empty case skips them.
                Case 9, 11, 13 'Typically must bijection as above. We want to exclude lines with
                Case 1 To 8
                    If wsheet.Cells(I, 0).Value = "True" Then
                        If OvhSheet Is Nothing Then
                            ListLevel.Add(I - 1)
                        Else
                            ListLevel.Add(I)
                        End If
                        boolDescr = True
                    End If
                Case 10
                    If wsheet.Cells(I, 0).Value = "True" Then
                        boolTask = True
                    End If
                Case 12, 14
                    If wsheet.Cells(I, 0).Value = "True" Then
                        boolTotals = True
                    End If
            End Select
        Next
        If OvhSheet Is Nothing Then
            If boq IsNot Nothing Then
                If boolDescr Then
                    ' Description and basic styles follow the selected-rows or all-rows choice,
                    ' while totals are always applied to all rows. If neither radio button is
                    ' checked, the description and basic groups are not applied.
                    If rbSelectedRows.Checked Then
                        boq.ApplyFonts(clBoq.FontTypes.Description, clBoq.FontSelections.Selection, FontImage, MinutesMode, ListLevel)
                    End If
                    If rbAllRows.Checked Then
                        boq.ApplyFonts(clBoq.FontTypes.Description, clBoq.FontSelections.All, FontImage, MinutesMode, ListLevel)
                    End If
                End If
                If boolTask Then
                    If rbSelectedRows.Checked Then
                        boq.ApplyFonts(clBoq.FontTypes.Basic, clBoq.FontSelections.Selection, FontImage, MinutesMode, Nothing)
                    End If
                    If rbAllRows.Checked Then
                        boq.ApplyFonts(clBoq.FontTypes.Basic, clBoq.FontSelections.All, FontImage, MinutesMode, Nothing)
                    End If
                End If
                If boolTotals Then
                    boq.ApplyFonts(clBoq.FontTypes.Totals, clBoq.FontSelections.All, FontImage, MinutesMode, Nothing)
                End If
            End If
        Else
            ' Overhead mode ignores the ticked rows: it applies the overhead sheet's fonts, then
            ' aligns outlines on it.
            overhead.ApplyFonts(Nothing, -1, -1, False)
            matchingEstimate.AlignOutlinesInOptionsAnOverhead(OvhSheet)
        End If
    End Sub

    ''' <summary>
    ''' Enables Apply only while at least one linked cell holds "True"; label rows are skipped.
    ''' </summary>
    Private Sub WorkbookView1_ShapeAction(sender As Object, e As SpreadsheetGear.Windows.Forms.ShapeActionEventArgs) Handles WorkbookView1.ShapeAction
        btnApply.Enabled = False
        For I As Integer = 1 To 14
            Select Case I
                Case 9, 11, 13
                    Continue For
            End Select
            If wsheet.Cells(I, 0).Value = "True" Then
                btnApply.Enabled = True
                Exit For
            End If
        Next
    End Sub

    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        CheckCross()
    End Sub

    ''' <summary>
    ''' Places lblText left of the info button with a 3-pixel gap, with the label's vertical centre
    ''' on the button's top edge. For a button at (400, 20) and a 150×40 label, the label goes to
    ''' (247, 0).
    ''' </summary>
    Private Sub btnInfo_MouseHover(sender As Object, e As EventArgs) Handles btnInfo.MouseHover
        Dim pt As Drawing.Point
        pt.X = btnInfo.Location.X - lblText.Width - 3
        pt.Y = btnInfo.Location.Y - lblText.Height / 2
        lblText.Location = pt
        lblText.Visible = True
    End Sub
    Private Sub btnInfo_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo.MouseLeave
        lblText.Visible = False
    End Sub

    ''' <summary>
    ''' When ticked, rows 1 to 7 become branch-only levels 0 to 6, and row 8 becomes the minutes row
    ''' and is selected. When unticked, rows 1 to 8 go back to levels 0 to 7. Apply is enabled
    ''' either way.
    ''' </summary>
    Private Sub chkMinutes_CheckedChanged(sender As Object, e As EventArgs) Handles chkMinutes.CheckedChanged
        wsheet.Unprotect("")
        If chkMinutes.Checked Then
            For I As Integer = 1 To 7
                wsheet.Cells(I, 1).Value = String.Format(My.Resources.Resources.Fonts_TextLevel, I - 1) & " " & My.Resources.Resources.BranchesOnly
            Next
            wsheet.Cells(8, 1).Value = My.Resources.Resources.Fonts_TextMinutes
            WorkbookView1.RangeSelection = wsheet.Cells("B9")
        Else
            For I As Integer = 1 To 8
                wsheet.Cells(I, 1).Value = String.Format(My.Resources.Resources.Fonts_TextLevel, I - 1)
            Next
        End If
        wsheet.Protect("")
        btnApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Opens the "font_layout" help topic and marks the request handled so the default help
    ''' behaviour does not run.
    ''' </summary>
    Private Sub frmFont_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        GetHelp(Me, "font_layout", "")
        hlpevent.Handled = True
    End Sub




End Class
End Namespace
