' Hosts a cell-format alignment page whose controls double as state: combo indexes, three-state
' checkboxes, a degrees box and an invertible label. A caller runs Initialize to fill texts and
' lists, then may set FormatDefined to blank controls whose value is unknown and
' DisabledAlignmentCategory to lock controls. After that it reads the values back through the
' typed properties, checking IsFormatDefined first. The orientation preview, the degrees box and
' the inverted label stay in step through the click, mouse and value-changed handlers.
Imports Microsoft.VisualBasic.PowerPacks
Imports SpreadsheetGear
Imports System.Drawing.Drawing2D

Public Partial Class ucFormatCellsAlignment

    ''' <summary>
    ''' Single-bit members can be combined. All is 127. NotAllowed equals All, and Alignement equals
    ''' Alignment (3). RowHeight and General lie outside All, so All does not include them.
    ''' </summary>
    <Flags()>
    Public Enum FormatDefinedFlags As Short
        None = 0 ' A value that indicates that no members are in the set.
        HorizontalAlignment = 1 ' Indicates that the text is horizontally aligned.
        VerticalAlignment = 2 '	Indicates that the text is vertically aligned.
        WrapText = 4 '	Indicates that the text is wrapped.
        ShrinkToFit = 8 '	Indicates that the text is automatically shrunk to fit within the cell.
        MergeCells = 16 '	Indicates that the cell is merged.
        TextDirection = 32 '	Indicates the text direction.
        Orientation = 64
        All = HorizontalAlignment Or VerticalAlignment Or WrapText Or ShrinkToFit Or MergeCells Or TextDirection Or Orientation
        ' The names the estimate windows (part 037) use.
        Alignment = HorizontalAlignment Or VerticalAlignment
        Alignement = Alignment
        NotAllowed = All
        RowHeight = 128 ' The row height, which this control does not offer.
        General = 256 ' The general settings of a sheet, which this control does not offer.
    End Enum

    ''' <summary>
    ''' Only clears controls whose bit is absent and never restores the others. For example, passing
    ''' 0 blanks every control here. The TextDirection bit has no control to clear.
    ''' </summary>
    Public WriteOnly Property FormatDefined As FormatDefinedFlags
        Set(value As FormatDefinedFlags)
            If (value And FormatDefinedFlags.HorizontalAlignment) = 0 Then
                cmbHorizontalAlignment.SelectedIndex = -1
            End If
            If (value And FormatDefinedFlags.VerticalAlignment) = 0 Then
                cmbVerticalAlignment.SelectedIndex = -1
            End If
            If (value And FormatDefinedFlags.WrapText) = 0 Then
                chkWrapText.CheckState = CheckState.Indeterminate
            End If
            If (value And FormatDefinedFlags.ShrinkToFit) = 0 Then
                chkShrinkToFit.CheckState = CheckState.Indeterminate
            End If
            If (value And FormatDefinedFlags.MergeCells) = 0 Then
                chkMergeCells.CheckState = CheckState.Indeterminate
            End If
            If (value And FormatDefinedFlags.Orientation) = 0 Then
                ' An empty text is the marker that IsFormatDefined and the preview painter treat
                ' as "no orientation".
                nupDegrees.Text = String.Empty
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only disables and never re-enables, so a bit passed once keeps its control disabled for the
    ''' life of the control.
    ''' </summary>
    Public WriteOnly Property DisabledAlignmentCategory As FormatDefinedFlags
        Set(value As FormatDefinedFlags)
            If (value And FormatDefinedFlags.HorizontalAlignment) > 0 Then
                cmbHorizontalAlignment.Enabled = False
            End If
            If (value And FormatDefinedFlags.VerticalAlignment) > 0 Then
                cmbVerticalAlignment.Enabled = False
            End If
            If (value And FormatDefinedFlags.WrapText) > 0 Then
                chkWrapText.Enabled = False
            End If
            If (value And FormatDefinedFlags.ShrinkToFit) > 0 Then
                chkShrinkToFit.Enabled = False
            End If
            If (value And FormatDefinedFlags.MergeCells) > 0 Then
                chkMergeCells.Enabled = False
            End If
            If (value And FormatDefinedFlags.Orientation) > 0 Then
                gbOrientation.Enabled = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Select Case compares the whole value, so only single-bit members can match. Combined values
    ''' such as Alignment (3) or All fall through to False. A disabled control also counts as not
    ''' defined.
    ''' </summary>
    Public Function IsFormatDefined(ByVal value As FormatDefinedFlags) As Boolean
        Select Case value
            Case FormatDefinedFlags.HorizontalAlignment
                Return cmbHorizontalAlignment.Enabled AndAlso cmbHorizontalAlignment.SelectedIndex > -1
            Case FormatDefinedFlags.VerticalAlignment
                Return cmbVerticalAlignment.Enabled AndAlso cmbVerticalAlignment.SelectedIndex > -1
            Case FormatDefinedFlags.WrapText
                Return chkWrapText.Enabled AndAlso chkWrapText.CheckState <> CheckState.Indeterminate
            Case FormatDefinedFlags.ShrinkToFit
                Return chkShrinkToFit.Enabled AndAlso chkShrinkToFit.CheckState <> CheckState.Indeterminate
            Case FormatDefinedFlags.MergeCells
                Return chkMergeCells.Enabled AndAlso chkMergeCells.CheckState <> CheckState.Indeterminate
            Case FormatDefinedFlags.Orientation
                Return gbOrientation.Enabled AndAlso nupDegrees.Text.Length > 0
        End Select
        Return False
    End Function


    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property HorizontalAlignment As HAlign
        Get
            Return cmbHorizontalAlignment.SelectedIndex
        End Get
        Set(value As HAlign)
            cmbHorizontalAlignment.SelectedIndex = value
        End Set
    End Property
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property VerticalAlignment As VAlign
        Get
            Return cmbVerticalAlignment.SelectedIndex
        End Get
        Set(value As VAlign)
            cmbVerticalAlignment.SelectedIndex = value
        End Set
    End Property
    Public Property WrapText As Boolean
        Get
            Return chkWrapText.Checked
        End Get
        Set(value As Boolean)
            chkWrapText.Checked = value
        End Set
    End Property
    Public Property ShrinkToFit As Boolean
        Get
            Return chkShrinkToFit.Checked
        End Get
        Set(value As Boolean)
            chkShrinkToFit.Checked = value
        End Set
    End Property
    Public Property MergeCells As Boolean
        Get
            Return chkMergeCells.Checked
        End Get
        Set(value As Boolean)
            chkMergeCells.Checked = value
        End Set
    End Property
    ''' <summary>
    ''' 255 stands apart from the degree range. The getter yields 255 whenever the label is
    ''' inverted, otherwise the degrees value.
    ''' </summary>
    Public Property Orientation As Integer
        Get
            Return If(lblVertText.ForeColor = System.Drawing.Color.Black, nupDegrees.Value, 255)
        End Get
        Set(value As Integer)
            ' Zeroing the degrees first is safe: ValueChanged only clears the inversion for
            ' non-zero values, so the following InvertVertText(True) survives.
            If value = 255 Then
                nupDegrees.Value = 0
                InvertVertText(True)
            Else
                nupDegrees.Value = value
                ' The explicit reset is needed because setting 0 when the box already holds 0
                ' raises no ValueChanged to clear a previous inversion.
                InvertVertText(False)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Must run before the combos are used, since the alignment properties index into the lists it
    ''' loads.
    ''' </summary>
    Public Sub Initialize()
        gbTextAlignment.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_AL_TEXTALIGNMENT
        lblHorizontal.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_ALIGNMENT_HORIZONTAL
        lblVertical.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_ALIGNMENT_VERTICAL
        gbTextControl.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_AL_TEXTCONTROL
        chkWrapText.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_AL_TEXTCONTROL_WRAPTEXT
        chkShrinkToFit.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_AL_TEXTCONTROL_SHRINKTOFIT
        chkMergeCells.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_AL_TEXTCONTROL_MERGECELLS
        lblTextDirection.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_AL_RIGHTTOLEFT_TEXTDIR
        gbOrientation.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_AL_ORIENTATION
        lblDegrees.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_AL_ON_DEGREES

        LoadHorizontalAlignment()
        LoadVerticalAlignment()
    End Sub

    Private Sub LoadHorizontalAlignment()
        Dim horizontalAlignment As String() = New String() {My.Resources.FormatCellsDialogRes.FORMATCELLS_AT_HL_GENERAL,
              My.Resources.FormatCellsDialogRes.FORMATCELLS_AT_HL_LEFT,
              My.Resources.FormatCellsDialogRes.FORMATCELLS_AT_HL_CENTER,
              My.Resources.FormatCellsDialogRes.FORMATCELLS_AT_HL_RIGHT,
              My.Resources.FormatCellsDialogRes.FORMATCELLS_AT_HL_FILL,
              My.Resources.FormatCellsDialogRes.FORMATCELLS_AT_HL_JUSTIFY,
              My.Resources.FormatCellsDialogRes.FORMATCELLS_AT_HL_CENTER_ACROSS_SEL,
              My.Resources.FormatCellsDialogRes.FORMATCELLS_AT_HL_DISTRIBUTED}
        ' The array order fixes which index each alignment gets, and HorizontalAlignment relies on
        ' that index.
        Utility.LoadListControl(cmbHorizontalAlignment, horizontalAlignment, 0)
    End Sub
    Private Sub LoadVerticalAlignment()
        Dim verticalAlignment As String() = New String() {My.Resources.FormatCellsDialogRes.FORMATCELLS_AT_VL_TOP,
             My.Resources.FormatCellsDialogRes.FORMATCELLS_AT_VL_CENTER,
             My.Resources.FormatCellsDialogRes.FORMATCELLS_AT_VL_BOTTOM,
             My.Resources.FormatCellsDialogRes.FORMATCELLS_AT_VL_JUSTIFY,
             My.Resources.FormatCellsDialogRes.FORMATCELLS_AT_VL_DISTRIBUTED}
        Utility.LoadListControl(cmbVerticalAlignment, verticalAlignment, 0)
    End Sub
    Private Sub lblVertText_Click(sender As Object, e As EventArgs) Handles lblVertText.Click
        ' Toggles: a black foreground means not inverted, so the label gets inverted, and an
        ' inverted label gets restored.
        InvertVertText(lblVertText.ForeColor = System.Drawing.Color.Black)
        ' Zeroing after inverting keeps the inversion, because ValueChanged clears it only for
        ' non-zero values.
        nupDegrees.Value = 0
    End Sub

    Private Sub InvertVertText(ByVal invertOn As Boolean)
        With lblVertText
            If invertOn = True Then
                .ForeColor = Drawing.Color.White
                .BackColor = Drawing.Color.Black
            Else
                .ForeColor = Drawing.Color.Black
                .BackColor = Drawing.Color.White
            End If
        End With
    End Sub

    Private Sub lblOrientation_Paint(sender As Object, e As PaintEventArgs) Handles lblOrientation.Paint
        Try
            Dim gr As System.Drawing.Graphics = e.Graphics
            gr.Clear(System.Drawing.Color.White)
            ' The centre sits on the left edge at half height, so only the right half of the
            ' radius-75 circle falls inside the label.
            Call DrawCircle(gr, New System.Drawing.Point(0, lblOrientation.Height / 2), 75)
            ' Text is drawn only while the degrees box holds text, matching the "undefined" marker
            ' set by FormatDefined.
            If nupDegrees.Text.Length > 0 Then

                Dim txt As String = "T e x t ---"
                Dim ix As Integer = lblOrientation.Font.Height / 2
                Dim iy As Integer = lblOrientation.Height / 2

                Using sf As New StringFormat
                    sf.LineAlignment = StringAlignment.Center

                    ' The angle is negated because GDI+ rotates clockwise with y pointing down. A
                    ' positive degree value thus tilts the text upward.
                    Call RotateAt(gr, ix, iy, -nupDegrees.Value)
                    gr.DrawString(txt, lblOrientation.Font, Brushes.Black, ix, iy, sf)
                End Using
            End If
        Catch
        End Try
    End Sub

    Private Sub nupDegrees_ValueChanged(sender As Object, e As EventArgs) Handles nupDegrees.ValueChanged
        ' Any non-zero angle clears the inverted label, so inversion and a non-zero angle never
        ' coexist.
        If nupDegrees.Value <> 0 Then
            InvertVertText(False)
        End If
        lblOrientation.Invalidate()
    End Sub

    Private Sub RotateAt(ByVal gr As Graphics,
            ByVal cx As Integer, ByVal cy As Integer, ByVal angle As Single)
        ' The reset keeps rotations from earlier paints from piling up. The appended steps move
        ' the pivot to the origin, rotate, then move it back.
        gr.ResetTransform()
        gr.TranslateTransform(-cx, -cy, MatrixOrder.Append)
        gr.RotateTransform(angle, MatrixOrder.Append)
        gr.TranslateTransform(cx, cy, MatrixOrder.Append)
    End Sub

    Private Sub DrawCircle(ByVal g As Graphics, ByVal cp As Point, ByVal radius As Integer)
        Dim border As New Rectangle(cp.X - radius, cp.Y - radius, 2 * radius, 2 * radius)
        g.DrawEllipse(Pens.Black, border)
    End Sub

    Private Sub lblOrientation_MouseClick(sender As Object, e As MouseEventArgs) Handles lblOrientation.MouseClick
        _setOrientationDegreesFromLocation(e.Location)
    End Sub

    ''' <summary>
    ''' Converts a click into an angle around the pivot used by the painter. y is positive above the
    ''' middle, and x is measured from half the font height. For example, a point 50 right and 50
    ''' above gives z ≈ 70.71 and y/z ≈ 0.7071, so 45 degrees.
    ''' </summary>
    Private Sub _setOrientationDegreesFromLocation(p As Point)
        Dim y As Double = lblOrientation.Height / 2 - p.Y
        Dim x As Double = p.X - (lblOrientation.Font.Height / 2)

        ' Points left of the pivot are pulled onto the vertical axis. Below it they then give -90
        ' degrees, because y/z is -1 and Atan of -Infinity is -π/2.
        If x < 0 Then
            x = 0
        End If

        Dim z As Double = Math.Sqrt(Math.Pow(y, 2) + Math.Pow(x, 2))

        ' A click exactly on the pivot gives 0/0, which is NaN. Every comparison with NaN is false
        ' and the IsNaN check skips it, so the value stays unchanged.
        Dim deg As Double = ArcSin(y / z) * 180 / Math.PI
        If deg < nupDegrees.Minimum Then
            nupDegrees.Value = nupDegrees.Minimum
        ElseIf deg > nupDegrees.Maximum Then
            nupDegrees.Value = nupDegrees.Maximum
        ElseIf Double.IsNaN(deg) = False Then
            ' Truncate rounds toward zero, so 45.7 becomes 45 and -45.7 becomes -45.
            nupDegrees.Value = Math.Truncate(deg)
        End If
    End Sub

    ''' <summary>
    ''' Computes arcsine in radians through the identity atan(x / sqrt(1 - x²)). For x = -1 the
    ''' division gives -Infinity, and Atan returns -π/2.
    ''' </summary>
    Private Function ArcSin(ByVal X As Double) As Double
        If X <> 1 Then
            Return Math.Atan(X / Math.Sqrt(-X * X + 1))
        Else
            Return 90
        End If
    End Function


    Private Sub lblOrientation_MouseMove(sender As Object, e As MouseEventArgs) Handles lblOrientation.MouseMove
        ' Only drags with the left button update the angle, so plain hovering leaves it alone.
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            _setOrientationDegreesFromLocation(e.Location)
        End If
    End Sub

    Private Sub aComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbHorizontalAlignment.SelectedIndexChanged
    End Sub
End Class
