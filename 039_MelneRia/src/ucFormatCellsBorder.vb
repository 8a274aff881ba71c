' Provides a user control for the border page of a cell-format dialog. The user picks a line style
' and colour, then sets eight border toggle buttons directly, through the None/Outline/Inside
' presets, or by clicking a preview that draws sample cells and the chosen lines. Each toggle
' button's Tag holds the LineSample for that border. The host must call Initialize with the
' selection's column and row counts, load each border with setBorder and read results back with
' getBorder. The index order of _borderButtons is shared by the hit rectangles and point tables,
' and _applyingBorders keeps programmatic toggling from re-running Border_Changed.
Imports Elegant.Ui
Imports SpreadsheetGear

<System.ComponentModel.ToolboxItem(False)> Public Partial Class ucFormatCellsBorder
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Order is fixed in Initialize: 0 top, 1 inside horizontal, 2 bottom, 3 diagonal up, 4 left, 5
    ''' inside vertical, 6 right, 7 diagonal down; preset loops, hit rectangles and point tables all
    ''' rely on these indices.
    ''' </summary>
    Dim _borderButtons() As Elegant.Ui.ToggleButton

    ''' <summary>
    ''' While True, Border_Changed returns at once, so presets and setBorder can set Pressed without
    ''' their Tag samples being rewritten.
    ''' </summary>
    Private _applyingBorders As Boolean

    Dim _noHorCells As Integer
    Dim _noVerCells As Integer
    ''' <summary>
    ''' Holds up to four sample-cell rectangles; unused slots keep Width 0 and are skipped by the
    ''' painting and diagonal code.
    ''' </summary>
    Dim _diagRects(4) As Rectangle
    ''' <summary>
    ''' Number of sample cells drawn in the preview: 1, 2 or 4, chosen in Initialize from the cell
    ''' counts.
    ''' </summary>
    Dim _noSampleCells As Byte
    ''' <summary>
    ''' Click areas in the preview, indexed like _borderButtons; the two diagonal slots are empty,
    ''' so diagonals can only be set with their buttons.
    ''' </summary>
    Dim _borderRcts() As Rectangle

    Private _colorPicker As UtilityColorPicker

    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

#Region "Properties"

#End Region

    ''' <summary>
    ''' Must run before the preview is painted or clicked, because it builds the button and
    ''' rectangle arrays that those handlers index.
    ''' </summary>
    Public Sub Initialize(noHorCells As Integer, noVerCells As Integer)

        'Namen lokalisieren
        gbLine.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_BORDER_LINE
        gbPresets.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_BORDER_PRESETS
        gbBorder.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_BORDER_BORDER

        lblLineStyle.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_BORDER_STYLE
        lblLineColor.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_BORDER_COLOR
        lblPresetNone.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_BORDER_PRESETS_NONE
        lblPresetOutline.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_BORDER_PRESETS_OUTLINE
        lblPresetInside.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_BORDER_PRESETS_INSIDE
        txtBorderInfo.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_BORDER_INFO
        tbAutoColor.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_COLOR_AUTOMATIC

        MoreColorsButton1.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_FILL_MORECOLORS

        cpColor.ItemCategories(0).Caption = My.Resources.FormatCellsDialogRes.FORMATCELLS_COLOR_STANDARDCOLORS
        cpColor.ItemCategories(1).Caption = My.Resources.FormatCellsDialogRes.FORMATCELLS_COLOR_RECENTCOLORS

        'Farbauswahl binden
        _colorPicker = New UtilityColorPicker(cpColor, New EventHandler(AddressOf cpColor_BackColorChanged), tbAutoColor, False)

        Me.tbAutoColor.Pressed = True

        'Zeichenliste binden
        Dim ctxt = cmbLineStyle.BindingContext

        'Kleinsten Strich auswählen
        cmbLineStyle.SelectedIndex = 6
        cmbLineStyle.SelectedIndex = 6

        _noHorCells = noHorCells
        _noVerCells = noVerCells

        'Buttons aktivieren Innenliniebuttons in Abhängigkeit der Zellanzahl ein- bzw. ausschalten
        Me.InsideVertical.Enabled = noHorCells > 1
        Me.InsideHorizontal.Enabled = noVerCells > 1

        Me.btnPresetInside.Enabled = Me.InsideVertical.Enabled OrElse Me.InsideHorizontal.Enabled

        'Diagonalmuster berechnen
        Dim rc = lblBorderPreview.ClientRectangle

        Dim p1 = New Point(9, 9)
        Dim p2 = New Point(84, 9)
        Dim p3 = New Point(9, 54)
        Dim p4 = New Point(84, 54)
        Dim p5 = New Point(9, 99)

        ' Splits the 150x90 sample area at (9,9) into cells. For example, 3 columns by 1 row gives
        ' two 75x90 cells side by side, while 1 column by 4 rows gives two stacked 150x45 cells.
        ' Any other count, including zero, falls to the four-cell case.
        If _noHorCells = 1 AndAlso _noVerCells = 1 Then
            _noSampleCells = 1
            _diagRects(0) = New Rectangle(p1, New Size(150, 90))
        ElseIf _noHorCells > 1 AndAlso _noVerCells = 1 Then
            _noSampleCells = 2
            _diagRects(0) = New Rectangle(p1, New Size(75, 90))
            _diagRects(1) = New Rectangle(p2, New Size(75, 90))
        ElseIf _noHorCells = 1 AndAlso _noVerCells > 1 Then
            _noSampleCells = 2
            _diagRects(0) = New Rectangle(p1, New Size(150, 45))
            _diagRects(1) = New Rectangle(p3, New Size(150, 45))
        Else
            _noSampleCells = 4
            _diagRects(0) = New Rectangle(p1, New Size(75, 45))
            _diagRects(1) = New Rectangle(p3, New Size(75, 45))
            _diagRects(2) = New Rectangle(p2, New Size(75, 45))
            _diagRects(3) = New Rectangle(p4, New Size(75, 45))
        End If

        Dim ph = lblBorderPreview.Height
        Dim pw = lblBorderPreview.Width
        ' Hit strips are one third of the preview for a single cell and one fifth otherwise. With
        ' a 150x90 preview and pc 5, the top strip is (0,0,150,18), inside horizontal is
        ' (30,36,90,18) and inside vertical is (60,0,30,90). The divisions are floating point,
        ' rounded to integers by Rectangle.
        Dim pc = If(_noSampleCells = 1, 3, 5)

        _borderButtons = New Elegant.Ui.ToggleButton() {EdgeTop, InsideHorizontal, EdgeBottom, DiagonalUp, EdgeLeft, InsideVertical, EdgeRight, DiagonalDown}

        _borderRcts = {
            New Rectangle(0, 0, pw, ph / pc),
            New Rectangle(pw / pc, ph / 2 - (ph / pc) / 2, pw - ((2 * pw) / pc), ph / pc),
            New Rectangle(0, ph - (ph / pc), pw, ph / pc),
            New Rectangle(),
            New Rectangle(0, 0, pw / pc, ph),
            New Rectangle(pw / 2 - (pw / pc) / 2, 0, pw / pc, ph),
            New Rectangle(pw - (pw / pc), 0, pw / pc, ph),
            New Rectangle()
        }

    End Sub


    ''' <summary>
    ''' The presets are told apart by their Tag values 0, 1 and 2. Each preset copies the currently
    ''' selected line sample into the affected buttons' Tags with FormatDefined set to All.
    ''' </summary>
    Private Sub btnPreset_Click(sender As Object, e As EventArgs) Handles btnPresetNone.Click, btnPresetOutline.Click, btnPresetInside.Click

        Dim btn = DirectCast(sender, Elegant.Ui.Button)
        Dim ls = cmbLineStyle.SelectedItem

        ls.FormatDefined = CustomComboBox.LineComboBox.LineSample.FormatDefinedFlags.All

        Me._applyingBorders = True

        Select Case btn.Tag
            Case 0 'btnPresetNone

                ls.LineStyle = Nothing

                ' None unpresses every button, diagonals included, and gives each one the sample
                ' whose style was just cleared.
                For i As Byte = 0 To _borderButtons.Count - 1
                    Me._borderButtons(i).Pressed = False
                    Me._borderButtons(i).Tag = ls
                Next

            Case 1 'btnPresetOutline

                ' Step 2 visits indices 0, 2, 4 and 6, the four outer edges; they stay unpressed
                ' if no line style is selected.
                For i As Byte = 0 To _borderButtons.Count - 1 Step 2
                    Me._borderButtons(i).Pressed = ls.LineStyle <> Nothing
                    Me._borderButtons(i).Tag = ls
                Next

            Case 2 'btnPresetInside

                ' Visits indices 1 and 5, the two inside lines, and skips any that Initialize
                ' disabled.
                For i As Byte = 1 To 5 Step 4
                    If Me._borderButtons(i).Enabled Then
                        Me._borderButtons(i).Pressed = ls.LineStyle <> Nothing
                        Me._borderButtons(i).Tag = ls
                    End If
                Next

        End Select

        Me._applyingBorders = False

        Me.lblBorderPreview.Invalidate()
    End Sub

    ''' <summary>
    ''' Runs when the user toggles a border. It stores the selected sample in the button's Tag,
    ''' clearing the style first when the button was released.
    ''' </summary>
    Private Sub Border_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EdgeTop.PressedChanged, EdgeLeft.PressedChanged, EdgeBottom.PressedChanged, EdgeRight.PressedChanged, InsideVertical.PressedChanged, InsideHorizontal.PressedChanged, DiagonalDown.PressedChanged, DiagonalUp.PressedChanged

        If Me._applyingBorders Then Exit Sub

        Dim btn = DirectCast(sender, Elegant.Ui.ToggleButton)

        Dim ls = cmbLineStyle.SelectedItem

        ls.FormatDefined = CustomComboBox.LineComboBox.LineSample.FormatDefinedFlags.All

        Dim sym As Elegant.Ui.ToggleButton = Nothing

        If btn.Pressed = False Then
            ls.LineStyle = Nothing
        End If

        btn.Tag = ls

        ' Pressing one diagonal gives the other diagonal a new sample with the same style, colour,
        ' auto flag and weight. The other button's Pressed state is left unchanged.
        If btn.Pressed Then
            If btn Is Me.DiagonalDown Then
                sym = Me.DiagonalUp
            ElseIf btn Is Me.DiagonalUp Then
                sym = Me.DiagonalDown
            End If

            If sym IsNot Nothing Then

                Dim symLs = New CustomComboBox.LineComboBox.LineSample(ls.LineStyle, ls.LineColor, ls.LineAutoColor, ls.LineWeight)
                symLs.FormatDefined = CustomComboBox.LineComboBox.LineSample.FormatDefinedFlags.All
                sym.Tag = symLs

            End If

        End If

        Me.lblBorderPreview.Invalidate()

    End Sub

    ''' <summary>
    ''' Draws consecutive point pairs as separate segments, so points must come in pairs. With
    ''' fmtDef False it draws a 1-pixel solid gray line. With fmtDef True and no style, it draws
    ''' nothing.
    ''' </summary>
    Private Sub DrawLine(g As Graphics, fmtDef As Boolean, line As CustomComboBox.LineComboBox.LineSample, ParamArray points() As Point)
        Dim p As Pen

        If fmtDef Then

            If line.LineStyle = Nothing Then Exit Sub
            p = New Pen(line.LineColor, line.DashWidth)
            p.DashStyle = line.DashStyle

        Else
            p = New Pen(Color.Gray, 1)
            p.DashStyle = Drawing2D.DashStyle.Solid
        End If

        For i As Integer = 0 To points.Length - 1 Step 2
            g.DrawLine(p, points(i), points(i + 1))
        Next

    End Sub

    Private Sub lblBorderPreview_Paint(sender As Object, e As PaintEventArgs) Handles lblBorderPreview.Paint

        Try
            Dim ls As CustomComboBox.LineComboBox.LineSample

            ' Writes a centred word into each sample cell; slots with Width 0 are the unused ones.
            For Each r In _diagRects
                If r.Width <> 0 Then
                    Dim sf = New StringFormat()
                    sf.Alignment = StringAlignment.Center
                    sf.LineAlignment = StringAlignment.Center
                    e.Graphics.DrawString("Text", lblBorderPreview.Font, SystemBrushes.WindowText, r, sf)
                End If
            Next

            For i As Integer = 0 To _borderButtons.Count - 1
                ls = _borderButtons(i).Tag
                ' AndAlso binds tighter than OrElse. Pressed borders draw in their own style,
                ' while unpressed but enabled borders whose format is not fully defined draw in
                ' gray. Any exception, such as a button whose Tag is still Nothing, is caught and
                ' ends the rest of the painting.
                If _borderButtons(i).Pressed OrElse _borderButtons(i).Enabled AndAlso ls.FormatDefined <> CustomComboBox.LineComboBox.LineSample.FormatDefinedFlags.All Then
                    DrawLine(e.Graphics, _borderButtons(i).Pressed, ls, _getBorderSamplesPoints(i, ls.LineStyle = SpreadsheetGear.LineStyle.double))
                End If
            Next

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns the segment endpoints for border index i in preview coordinates. Diagonals are built
    ''' per sample cell, so four cells give eight points.
    ''' </summary>
    Private Function _getBorderSamplesPoints(i As Integer, doubleLine As Boolean) As Point()

        ' Static tables are built once and indexed by border position. Rows 3 and 7 are never
        ' reached, because the diagonal buttons return earlier.
        Static bLine As Point(,) = {
            {New Point(9, 9), New Point(159, 9)},
            {New Point(9, 54), New Point(159, 54)},
            {New Point(9, 99), New Point(159, 99)},
            {New Point(9, 99), New Point(159, 9)},
            {New Point(9, 99), New Point(9, 9)},
            {New Point(84, 99), New Point(84, 9)},
            {New Point(159, 99), New Point(159, 9)},
            {New Point(159, 99), New Point(9, 9)}
        }

        ' The second line of a double border is inset by 2 pixels, e.g. top at y 11 against 9.
        Static bLine2 As Point(,) = {
            {New Point(11, 11), New Point(157, 11)},
            {New Point(11, 56), New Point(157, 56)},
            {New Point(11, 97), New Point(157, 97)},
            {New Point(11, 97), New Point(157, 11)},
            {New Point(11, 97), New Point(11, 11)},
            {New Point(86, 97), New Point(86, 11)},
            {New Point(157, 97), New Point(157, 11)},
            {New Point(157, 97), New Point(11, 11)}
        }

        Dim ptsDu(_noSampleCells * 2 - 1) As Point

        ' DiagonalDown runs from each cell's top-left to its bottom-right corner; DiagonalUp runs
        ' from bottom-left to top-right.
        If _borderButtons(i).Equals(DiagonalDown) Then
            For dri As Byte = 0 To _noSampleCells - 1
                If _diagRects(dri).Width Then
                    ptsDu(dri * 2) = New Point(_diagRects(dri).X, _diagRects(dri).Y)
                    ptsDu(dri * 2 + 1) = New Point(_diagRects(dri).Right, _diagRects(dri).Bottom)
                End If
            Next
            Return ptsDu
        ElseIf Me._borderButtons(i).Equals(DiagonalUp) Then
            For dri As Byte = 0 To _noSampleCells - 1
                If _diagRects(dri).Width Then
                    ptsDu(dri * 2) = New Point(_diagRects(dri).Left, _diagRects(dri).Bottom)
                    ptsDu(dri * 2 + 1) = New Point(_diagRects(dri).Right, _diagRects(dri).Top)
                End If
            Next
            Return ptsDu
        ElseIf doubleLine Then
            Return {bLine(i, 0), bLine(i, 1), bLine2(i, 0), bLine2(i, 1)}
        Else

            Return {bLine(i, 0), bLine(i, 1)}
        End If

    End Function

    ''' <summary>
    ''' Pushes the picked colour into the line-style list and repaints the selected-style sample.
    ''' </summary>
    Private Sub cpColor_BackColorChanged(sender As Object, e As EventArgs)
        'Farbe in Farbliste aktualisieren
        Me.cmbLineStyle.LineColor = _colorPicker.SelectedColor

        Me.lblSelLineStyle.Invalidate()
    End Sub

    ''' <summary>
    ''' Paints the selected style across the label's middle in the picked colour, and first writes
    ''' that colour into the selected sample. Index 0 is not drawn.
    ''' </summary>
    Private Sub lblSelLineStyle_Paint(sender As Object, e As PaintEventArgs) Handles lblSelLineStyle.Paint
        Try
            Dim ls = Me.cmbLineStyle.SelectedItem
            ls.LineColor = Me._colorPicker.SelectedColor
            If cmbLineStyle.SelectedIndex > 0 Then
                DrawLine(e.Graphics,
                         True,
                         ls,
                         _getLinePoints(e.ClipRectangle, ls.LineStyle = SpreadsheetGear.LineStyle.double)
                         )
            End If
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' A double line adds a second segment 3 pixels above the centre line.
    ''' </summary>
    Private Function _getLinePoints(r As Rectangle, doubleLine As Boolean) As Point()
        If doubleLine Then
            Return {New Point(0, r.Height / 2),
                    New Point(r.Width, r.Height / 2),
                    New Point(0, r.Height / 2 - 3),
                    New Point(r.Width, r.Height / 2 - 3)
            }
        Else
            Return {New Point(0, r.Height / 2),
                    New Point(r.Width, r.Height / 2)
            }
        End If
    End Function


    Private Sub cmbLineStyle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbLineStyle.SelectedIndexChanged
        Me.lblSelLineStyle.Invalidate()
    End Sub

    ''' <summary>
    ''' Returns the sample stored for border index i, or Nothing if none was ever assigned.
    ''' </summary>
    Public Function getBorder(i As Integer) As CustomComboBox.LineComboBox.LineSample
        Dim ls = _borderButtons(i).Tag
        If ls Is Nothing Then Return Nothing
        Return ls
    End Function

    ''' <summary>
    ''' Presses the button only when the incoming line is fully defined and has a style. Under
    ''' automatic colour, a line's explicit colour is copied into the picker.
    ''' </summary>
    Public Sub setBorder(i As Integer, line As CustomComboBox.LineComboBox.LineSample)
        Me._applyingBorders = True
        _borderButtons(i).Tag = line
        _borderButtons(i).Pressed = line.FormatDefined = CustomComboBox.LineComboBox.LineSample.FormatDefinedFlags.All AndAlso line.LineStyle <> Nothing

        If Not line.LineAutoColor And Me.tbAutoColor.Pressed Then Me._colorPicker.SelectedColor = line.LineColor

        Me._applyingBorders = False
    End Sub

    ''' <summary>
    ''' Toggles the first enabled button whose strip contains the click and then stops. Overlapping
    ''' strips, such as the top edge and inside vertical, are decided by index order. The toggle
    ''' then runs Border_Changed as a normal press.
    ''' </summary>
    Private Sub lblBorderPreview_MouseClick(sender As Object, e As MouseEventArgs) Handles lblBorderPreview.MouseClick

        For i As Integer = 0 To _borderRcts.Count - 1
            If _borderRcts(i).Width AndAlso _borderRcts(i).Contains(e.Location) AndAlso _borderButtons(i).Enabled Then
                _borderButtons(i).Pressed = Not _borderButtons(i).Pressed
                Exit Sub
            End If
        Next
    End Sub

End Class
